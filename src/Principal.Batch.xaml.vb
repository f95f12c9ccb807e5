' Adds to the main window a helper that lazily splits any sequence into consecutive chunks of a
' given size.
Imports System.Windows.Threading
Imports CentralCompumate.Net.MSSQL
Imports System.Windows.Markup

Imports Toast
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports CentralCompumate.Net.Estruturas.Windows
Imports Xceed.Wpf.Toolkit.PropertyGrid.Commands
Imports CentralCompumate.Migracao

Partial Public Class PrincipalWindow
    Inherits Window



    Public Iterator Function Batch(Of T)(enumerator As IEnumerable(Of T), size As Integer) As IEnumerable(Of IEnumerable(Of T))

        Dim total As Integer = enumerator.Count()
        Dim i As Integer = 0
        ' The loop tests at the end: 7 items with size 3 give chunks of 3, 3 and 1, and an empty
        ' source still yields one empty chunk.
        Do
            Yield enumerator.Skip(i).Take(size)
            i = i + size
        Loop While i < total
    End Function

End Class
