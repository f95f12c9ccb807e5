' Stand-in for the server behind servico.svc (SQL Server and the real service can't be had here).
Imports Mono.Data.Sqlite
' ISNULL(a, b) is not here: SQLite parses ISNULL as an operator, so ServicoBanco.Adaptar turns it into IFNULL.

''' <summary>GETDATE(): the local date and time as text 'yyyy-MM-dd HH:mm:ss'.</summary>
<SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class FuncaoGetDate
    Inherits SqliteFunction

    Public Overrides Function Invoke(args() As Object) As Object
        Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
End Class

''' <summary>LEN(s): the length of s without its trailing spaces; NULL stays NULL.</summary>
<SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class FuncaoLen
    Inherits SqliteFunction

    Public Overrides Function Invoke(args() As Object) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
        Return CLng(Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture).TrimEnd(" "c).Length)
    End Function
End Class
