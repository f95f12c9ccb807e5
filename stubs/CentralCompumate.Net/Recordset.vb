' Stand-in for CentralCompumate.Net.Recordset (the maker's data library cannot be had here).
' A cursor over a DataTable that the service fills, and a builder of the column and value parts
' of INSERT and UPDATE statements, each value written by its TP.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class Recordset
    Public Enum TP
        Text
        Texto
        [Char]
        _string
        tpText
        Numerico
        Numero
        [Decimal]
        [Integer]
        Valor
        _number
        tpInteger
        DataEHora
        tpDataHora
        Expressao
        SemAspas
        _raw
        TPFunction
        OUT
        [IN]
        TPValue
    End Enum

    Private fTabela As New DataTable
    Private fPosicao As Integer
    Private fEOF As Boolean = True
    Private ReadOnly fCampos As New List(Of KeyValuePair(Of String, String))

    Public Property DataTable As DataTable
        Get
            Return fTabela
        End Get
        Set(value As DataTable)
            fTabela = If(value, New DataTable)
            MoveFirst()
        End Set
    End Property

    Public Property EOF As Boolean
        Get
            Return fEOF
        End Get
        Set(value As Boolean)
            fEOF = value
        End Set
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return fTabela.Rows.Count
        End Get
    End Property

    Public Property AbsolutePosition As Integer
        Get
            Return fPosicao
        End Get
        Set(value As Integer)
            fPosicao = value
            fEOF = fPosicao < 0 OrElse fPosicao >= fTabela.Rows.Count
        End Set
    End Property

    Public Sub MoveFirst()
        AbsolutePosition = 0
    End Sub

    Public Sub MoveNext()
        AbsolutePosition = fPosicao + 1
    End Sub

    Default Public Property Item(byCampo As String) As Object
        Get
            Return Fields(byCampo)
        End Get
        Set(value As Object)
            Fields(byCampo) = value
        End Set
    End Property

    Public Property Fields(byCampo As String) As Object
        Get
            Return LinhaAtual()(byCampo)
        End Get
        Set(value As Object)
            LinhaAtual()(byCampo) = If(value, DBNull.Value)
        End Set
    End Property

    Private Function LinhaAtual() As DataRow
        If fEOF Then Throw New InvalidOperationException("Nenhum registro atual (EOF).")
        Return fTabela.Rows(fPosicao)
    End Function

    ''' <summary>The service answers with the table's XML, gzip-compressed, in Base64 text.</summary>
    Public Function GetString(byDados As Byte()) As String
        Return Encoding.UTF8.GetString(byDados)
    End Function

    Public Sub SetXMLDecompress(byTexto As String)
        Dim lDataSet As New DataSet
        Using lEntrada As New GZipStream(New MemoryStream(Convert.FromBase64String(byTexto)), CompressionMode.Decompress)
            lDataSet.ReadXml(lEntrada, XmlReadMode.ReadSchema)
        End Using
        Dim lTabela As DataTable = If(lDataSet.Tables.Count > 0, lDataSet.Tables(0), New DataTable)
        lDataSet.Tables.Remove(lTabela)
        DataTable = lTabela
    End Sub

    ''' <summary>Add() or Add("") starts a new list of columns.</summary>
    Public Sub Add(Optional byCampo As String = "")
        fCampos.Clear()
    End Sub

    Public Sub Add(byCampo As String, byValor As Object, Optional byTipo As TP = TP.IN)
        Dim lValor As String = Formata(byValor, byTipo)
        fCampos.RemoveAll(Function(c) String.Equals(c.Key, byCampo, StringComparison.OrdinalIgnoreCase))
        fCampos.Add(New KeyValuePair(Of String, String)(byCampo, lValor))
    End Sub

    Public Sub Clear()
        fCampos.Clear()
    End Sub

    ''' <summary>"(col, ...) VALUES (val, ...)". The callers pass False at times; the text is the same.</summary>
    Public Function Insert(Optional byCompleto As Boolean = True) As String
        Return "(" & String.Join(", ", fCampos.Select(Function(c) c.Key)) & ") VALUES (" &
               String.Join(", ", fCampos.Select(Function(c) c.Value)) & ")"
    End Function

    ''' <summary>"SET col = val, ...". The callers pass False at times; the text is the same.</summary>
    Public Function Update(Optional byCompleto As Boolean = True) As String
        Return "SET " & String.Join(", ", fCampos.Select(Function(c) c.Key & " = " & c.Value))
    End Function

    Public Sub Close()
        fTabela = New DataTable
        fEOF = True
    End Sub

    Public Sub Dispose()
        Close()
        fCampos.Clear()
    End Sub

    Private Shared Function Formata(byValor As Object, byTipo As TP) As String
        If byValor Is Nothing OrElse IsDBNull(byValor) Then Return "NULL"
        Select Case byTipo
            Case TP.Text, TP.Texto, TP.Char, TP._string, TP.tpText
                Return Aspas(CStr(byValor))
            Case TP.Numerico, TP.Numero, TP.Decimal, TP.Integer, TP.Valor, TP._number, TP.tpInteger
                ' A parameter (@Controle) or an expression (getdate()) goes as it is, unquoted.
                If TypeOf byValor Is String AndAlso Trim(CStr(byValor)) <> "" AndAlso Not IsNumeric(byValor) Then Return CStr(byValor)
                Return Numero(byValor)
            Case TP.DataEHora, TP.tpDataHora
                Return Data(byValor)
            Case TP.Expressao, TP.SemAspas, TP._raw, TP.TPFunction, TP.OUT
                Return CStr(byValor)
            Case Else
                If TypeOf byValor Is Date Then Return Data(byValor)
                If TypeOf byValor Is Boolean Then Return If(CBool(byValor), "1", "0")
                If TypeOf byValor Is String Then
                    If CStr(byValor).StartsWith("@") Then Return CStr(byValor)
                    Return Aspas(CStr(byValor))
                End If
                Return Numero(byValor)
        End Select
    End Function

    Private Shared Function Aspas(byTexto As String) As String
        Return "'" & byTexto.Replace("'", "''") & "'"
    End Function

    Private Shared Function Numero(byValor As Object) As String
        If TypeOf byValor Is Boolean Then Return If(CBool(byValor), "1", "0")
        If Not IsNumeric(byValor) Then Return "0"
        Return CDec(byValor).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Data(byValor As Object) As String
        If TypeOf byValor Is Date Then Return "'" & CDate(byValor).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        Return Aspas(CStr(byValor))
    End Function
End Class
