' Stand-in for CentralCompumate.Net.Commander (the maker's data library cannot be had here):
' the connection address read from Conexao.ini, the operator, the log and small value helpers.
Imports System.IO

Public Class Commander
    Public Property URL As String = ""
    Public Property Operador As Integer
    Public Property Path As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)

    ''' <summary>Reads URL= of the [SERVICE] section of Conexao.ini in Path into URL and byURL.</summary>
    Public Function CarregarConexao(ByRef byURL As String) As Boolean
        Try
            Dim lSecao As String = ""
            For Each lLinha As String In File.ReadAllLines(IO.Path.Combine(Path, "Conexao.ini"))
                lLinha = lLinha.Trim()
                If lLinha.StartsWith("[") Then
                    lSecao = lLinha.Trim("["c, "]"c).ToUpperInvariant()
                ElseIf lSecao = "SERVICE" AndAlso lLinha.ToUpperInvariant().StartsWith("URL=") Then
                    URL = lLinha.Substring(4).Trim().TrimEnd("/"c)
                End If
            Next
            byURL = URL
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Appends a line to log\yyyy-MM-dd.txt under Path.</summary>
    Public Sub GravarLog(byMensagem As String, Optional byErro As Boolean = False, Optional byTela As String = "", Optional byComplemento As String = "")
        Try
            Dim lPasta As String = IO.Path.Combine(Path, "log")
            Directory.CreateDirectory(lPasta)
            File.AppendAllText(IO.Path.Combine(lPasta, Now.ToString("yyyy-MM-dd") & ".txt"),
                               Now.ToString("HH:mm:ss") & If(byErro, " ERRO ", " ") & byTela & " " & byMensagem & " " & byComplemento & Environment.NewLine)
        Catch
        End Try
    End Sub

    ''' <summary>Adds DataAlt and OperadorAlt to the columns of an INSERT or UPDATE.</summary>
    Public Sub AtribuirDataOperador(byRs As Recordset)
        byRs.Add("DataAlt", "GETDATE()", Recordset.TP.Expressao)
        byRs.Add("OperadorAlt", Operador, Recordset.TP.Numerico)
    End Sub

    ''' <summary>The digits of byTexto, or byPadrao when there are none.</summary>
    Public Function SoNumeros(byTexto As Object, Optional byPadrao As Object = "") As String
        Dim lDigitos As String = New String(CStr(If(IsDBNull(byTexto), "", byTexto)).Where(Function(c) Char.IsDigit(c)).ToArray())
        Return If(lDigitos = "", CStr(byPadrao), lDigitos)
    End Function

    ''' <summary>byTexto in exactly byTamanho columns: "T" left-aligned text, "N" right-aligned number.</summary>
    Public Function CFixo(byTexto As Object, byTamanho As Integer, Optional byTipo As String = "T") As String
        Dim lTexto As String = CStr(If(IsDBNull(byTexto), "", byTexto))
        If lTexto.Length > byTamanho Then lTexto = lTexto.Substring(0, byTamanho)
        Return If(UCase(byTipo) = "N", lTexto.PadLeft(byTamanho), lTexto.PadRight(byTamanho))
    End Function

    ''' <summary>byValor, or byPadrao when it is Nothing, DBNull or blank. byPadrao "**" means a number: Val(byValor).</summary>
    Public Function ValNull(byValor As Object, Optional byPadrao As Object = "") As Object
        Dim lVazio As Boolean = byValor Is Nothing OrElse IsDBNull(byValor) OrElse Trim(CStr(byValor)) = ""
        If CStr(byPadrao) = "**" Then Return If(lVazio, 0, Val(CStr(byValor).Replace(",", ".")))
        Return If(lVazio, byPadrao, byValor)
    End Function
End Class
