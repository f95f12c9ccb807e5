' Stand-in for the server behind servico.svc (SQL Server and the real service can't be had here).
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.IO.Compression
Imports System.ServiceModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' The four operations over SQLite files, one file per database name the client passes
''' ("GERAL", "CRP0001", ...), created from the embedded schema.sql on first use. Calls are run
''' one at a time. An error goes back to the client as a fault carrying its message.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
Public Class ServicoBanco
    Implements IServico

    Private ReadOnly _pasta As String
    Private ReadOnly _trava As New Object

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(FuncaoGetDate))
        SqliteFunction.RegisterFunction(GetType(FuncaoLen))
    End Sub

    Public Sub New(pastaDados As String)
        _pasta = Path.GetFullPath(pastaDados)
    End Sub

    Public Function OpenClient(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer) As Byte() Implements IServico.OpenClient
        SyncLock _trava
            Using cn = Abrir(byDataBase), cmd = New SqliteCommand(Adaptar(bySql), cn)
                Using rd = cmd.ExecuteReader()
                    Return Codificar(Ler(rd, byTable))
                End Using
            End Using
        End SyncLock
    End Function

    Public Function OpenClientPage(request As OpenClientPageRequest) As OpenClientPageResponse Implements IServico.OpenClientPage
        SyncLock _trava
            Dim consulta = Adaptar(request.bySql).Trim().TrimEnd(";"c)
            Dim pagina = Math.Max(1L, request.byPage)
            Dim linhas = If(request.byRows > 0, request.byRows, -1L)
            Dim resposta As New OpenClientPageResponse()
            Using cn = Abrir(request.byDataBase)
                Using cmd = New SqliteCommand("SELECT * FROM (" & consulta & ") LIMIT @linhas OFFSET @inicio", cn)
                    cmd.Parameters.AddWithValue("@linhas", linhas)
                    cmd.Parameters.AddWithValue("@inicio", If(linhas > 0, (pagina - 1) * linhas, 0L))
                    Using rd = cmd.ExecuteReader()
                        resposta.OpenClientPageResult = Codificar(Ler(rd, request.byTable))
                    End Using
                End Using
                Dim contagem = If(String.IsNullOrWhiteSpace(request.bySqlCount), "SELECT COUNT(*) FROM (" & consulta & ")", Adaptar(request.bySqlCount))
                Using cmd = New SqliteCommand(contagem, cn)
                    Dim total = cmd.ExecuteScalar()
                    resposta.byRowCount = If(total Is Nothing OrElse TypeOf total Is DBNull, 0L, Convert.ToInt64(total))
                End Using
            End Using
            Return resposta
        End SyncLock
    End Function

    Public Sub ExecuteClient(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer) Implements IServico.ExecuteClient
        SyncLock _trava
            Dim exclusao = Regex.Match(bySql, "^\s*EXEC(?:UTE)?\s+Exclusao\s+'((?:[^']|'')*)'\s*,\s*'((?:[^']|'')*)'\s*,\s*'((?:[^']|'')*)'\s*(?:,\s*[^;]*)?;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If exclusao.Success Then
                Dim base = exclusao.Groups(1).Value.Replace("''", "'")
                Dim tabela = exclusao.Groups(2).Value.Replace("''", "'").Trim()
                Dim filtro = exclusao.Groups(3).Value.Replace("''", "'").Trim()
                If Not Regex.IsMatch(tabela, "^\[?\w+\]?$") Then Throw New ArgumentException("Exclusao: tabela inválida: " & tabela)
                If Not Regex.IsMatch(filtro, "^WHERE\s", RegexOptions.IgnoreCase) Then Throw New ArgumentException("Exclusao: o filtro deve começar com WHERE: " & filtro)
                Executar(base, "DELETE FROM " & tabela & " " & filtro)
            Else
                Executar(byDataBase, bySql)
            End If
        End SyncLock
    End Sub

    Public Function ExecuteClientID(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer) As Long Implements IServico.ExecuteClientID
        SyncLock _trava
            Using cn = Abrir(byDataBase), cmd = New SqliteCommand(Adaptar(bySql), cn)
                If Regex.IsMatch(bySql, "@Controle\b", RegexOptions.IgnoreCase) Then
                    Dim tabela = Regex.Match(bySql, "INSERT\s+INTO\s+(\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase)
                    If Not tabela.Success Then Throw New ArgumentException("ExecuteClientID: @Controle sem INSERT INTO <tabela>")
                    Dim novo As Long
                    Using proximo = New SqliteCommand("SELECT IFNULL(MAX(Controle), 0) + 1 FROM " & tabela.Groups(1).Value, cn)
                        novo = Convert.ToInt64(proximo.ExecuteScalar())
                    End Using
                    cmd.Parameters.AddWithValue("@Controle", novo)
                    cmd.ExecuteNonQuery()
                    Return novo
                End If
                cmd.ExecuteNonQuery()
                Using ultimo = New SqliteCommand("SELECT last_insert_rowid()", cn)
                    Return Convert.ToInt64(ultimo.ExecuteScalar())
                End Using
            End Using
        End SyncLock
    End Function

    ''' <summary>
    ''' SQLite parses ISNULL as its own postfix operator, so no function of that name can be
    ''' called; ISNULL( outside string literals becomes SQLite's IFNULL(, which does the same.
    ''' Nothing else of the text is changed.
    ''' </summary>
    Public Shared Function Adaptar(sql As String) As String
        If String.IsNullOrEmpty(sql) Then Return sql
        Dim partes = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 0 To partes.Length - 1 Step 2
            partes(i) = Regex.Replace(partes(i), "\bISNULL(\s*\()", "IFNULL$1", RegexOptions.IgnoreCase)
        Next
        Return String.Concat(partes)
    End Function

    Private Sub Executar(base As String, sql As String)
        Using cn = Abrir(base), cmd = New SqliteCommand(Adaptar(sql), cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Opens the file of the named database, creating it from schema.sql the first time.</summary>
    Private Function Abrir(base As String) As SqliteConnection
        Dim nome = If(String.IsNullOrWhiteSpace(base), "GERAL", base.Trim())
        If Not Regex.IsMatch(nome, "^\w+$") Then Throw New ArgumentException("Base de dados inválida: " & nome)
        Directory.CreateDirectory(_pasta)
        Dim arquivo = Path.Combine(_pasta, nome.ToUpperInvariant() & ".db")
        Dim nova = Not File.Exists(arquivo)
        ' Each database name becomes its own SQLite file in the data folder, so "crp0001" and
        ' "CRP0001" both open CRP0001.db. SQL Server would instead hold named databases on one
        ' server.
        Dim cn As New SqliteConnection("Data Source=" & arquivo & ";Version=3;")
        cn.Open()
        ' With synchronous off, SQLite does not force committed writes to disk. SQL Server commits
        ' are durable, so writes made here can be lost if the machine stops.
        Using cmd = New SqliteCommand("PRAGMA synchronous = OFF", cn)
            cmd.ExecuteNonQuery()
        End Using
        If nova Then
            Try
                Using tr = cn.BeginTransaction(), cmd = New SqliteCommand(Esquema(), cn, tr)
                    cmd.ExecuteNonQuery()
                    tr.Commit()
                End Using
            Catch
                cn.Dispose()
                File.Delete(arquivo)
                Throw
            End Try
        End If
        Return cn
    End Function

    Private Shared Function Esquema() As String
        Using s = GetType(ServicoBanco).Assembly.GetManifestResourceStream("Servico.schema.sql"), leitor As New StreamReader(s, Encoding.UTF8)
            Return leitor.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Reads the result into a DataTable. A column's type comes from its declared SQLite type
    ''' (INTEGER, REAL, DATETIME, TEXT, BLOB); a computed column takes the type of its values, and
    ''' one whose values are all 'yyyy-MM-dd[ HH:mm[:ss]]' texts becomes a DateTime column.
    ''' Repeated column names get 1, 2, ... appended, as a data adapter does.
    ''' </summary>
    Private Shared Function Ler(rd As SqliteDataReader, nomeTabela As String) As DataTable
        Dim dt As New DataTable(If(String.IsNullOrEmpty(nomeTabela), "Tabela", nomeTabela))
        Dim n = rd.FieldCount
        Dim declarados(n - 1) As Type
        For i = 0 To n - 1
            declarados(i) = TipoDeclarado(rd.GetDataTypeName(i))
        Next
        Dim linhas As New List(Of Object())
        While rd.Read()
            Dim valores(n - 1) As Object
            For i = 0 To n - 1
                valores(i) = LerValor(rd, i, declarados(i))
            Next
            linhas.Add(valores)
        End While
        For i = 0 To n - 1
            Dim nome = rd.GetName(i)
            If String.IsNullOrEmpty(nome) Then nome = "Column" & (i + 1)
            Dim unico = nome, k = 1
            While dt.Columns.Contains(unico)
                unico = nome & k
                k += 1
            End While
            dt.Columns.Add(unico, If(declarados(i), TipoDosValores(linhas, i)))
        Next
        For Each valores In linhas
            For i = 0 To n - 1
                valores(i) = Converter(valores(i), dt.Columns(i).DataType)
            Next
            dt.Rows.Add(valores)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' REAL columns are read as Double (the reader would give Single). A stored value the reader
    ''' cannot convert to the declared type (say '' in a DATETIME column) is taken as its text.
    ''' </summary>
    Private Shared Function LerValor(rd As SqliteDataReader, i As Integer, declarado As Type) As Object
        If rd.IsDBNull(i) Then Return DBNull.Value
        Try
            If declarado Is GetType(Double) Then Return rd.GetDouble(i)
            Return rd.GetValue(i)
        Catch
            Try
                Return rd.GetString(i)
            Catch
                Return DBNull.Value
            End Try
        End Try
    End Function

    Private Shared Function TipoDeclarado(declarado As String) As Type
        Dim t = If(declarado, "").ToUpperInvariant()
        If t = "" Then Return Nothing
        If t.Contains("INT") Then Return GetType(Long)
        If t.Contains("DATE") OrElse t.Contains("TIME") Then Return GetType(DateTime)
        If t.Contains("REAL") OrElse t.Contains("FLOA") OrElse t.Contains("DOUB") OrElse t.Contains("NUM") OrElse t.Contains("DEC") OrElse t.Contains("MONEY") Then Return GetType(Double)
        If t.Contains("BLOB") OrElse t.Contains("BINARY") Then Return GetType(Byte())
        Return GetType(String)
    End Function

    Private Shared ReadOnly DataTexto As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}(:\d{2}(\.\d{1,7})?)?)?$")

    Private Shared Function TipoDosValores(linhas As List(Of Object()), i As Integer) As Type
        Dim tipo As Type = Nothing
        Dim todasDatas = True
        For Each valores In linhas
            Dim v = valores(i)
            If TypeOf v Is DBNull Then Continue For
            Dim t As Type
            If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Boolean Then
                t = GetType(Long)
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                t = GetType(Double)
            Else
                t = v.GetType()
            End If
            If Not (TypeOf v Is String AndAlso DataTexto.IsMatch(CStr(v))) Then todasDatas = False
            If tipo Is Nothing OrElse tipo Is t Then
                tipo = t
            ElseIf (tipo Is GetType(Long) AndAlso t Is GetType(Double)) OrElse (tipo Is GetType(Double) AndAlso t Is GetType(Long)) Then
                tipo = GetType(Double)
            Else
                tipo = GetType(String)
            End If
        Next
        If tipo Is GetType(String) AndAlso todasDatas Then Return GetType(DateTime)
        Return If(tipo, GetType(String))
    End Function

    ''' <summary>Converts a value to the column's type; a value that does not fit becomes NULL.</summary>
    Private Shared Function Converter(v As Object, tipo As Type) As Object
        If TypeOf v Is DBNull OrElse v.GetType() Is tipo Then Return v
        Try
            If tipo Is GetType(String) Then
                If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
                Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
            End If
            If tipo Is GetType(DateTime) Then
                If TypeOf v Is String Then Return DateTime.Parse(CStr(v), Globalization.CultureInfo.InvariantCulture)
                Return DBNull.Value
            End If
            If tipo Is GetType(Byte()) Then
                If TypeOf v Is String Then Return Encoding.UTF8.GetBytes(CStr(v))
                Return DBNull.Value
            End If
            If TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Return DBNull.Value
            Return Convert.ChangeType(v, tipo, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Wire format the client decodes: DataTable.WriteXml with its schema, UTF-8, gzip, Base64,
    ''' and the Base64 text as UTF-8 bytes.
    ''' </summary>
    Public Shared Function Codificar(dt As DataTable) As Byte()
        Using compactado As New MemoryStream()
            Using gz As New GZipStream(compactado, CompressionMode.Compress, True)
                Using xml As New MemoryStream()
                    dt.WriteXml(xml, XmlWriteMode.WriteSchema)
                    xml.Position = 0
                    xml.CopyTo(gz)
                End Using
            End Using
            Return Encoding.UTF8.GetBytes(Convert.ToBase64String(compactado.ToArray()))
        End Using
    End Function
End Class
