Imports System.Windows

''' <summary>
''' The items handed over (status 40, Entregue) of the comandas still open, the latest first,
''' reloaded every 5 seconds.
''' </summary>
Public Class DeliveredOrdersWindow

    Public Sub New()
        InitializeComponent()
        ' Passes CarregaItensEntregues to AtualizaTelaBalcao, which the counter screens also use
        ' to reload their lists.
        AtualizaTelaBalcao(Me, AddressOf CarregaItensEntregues)
    End Sub

    Public Sub CarregaItensEntregues()
        Dim lRs As New Recordset

        ' Quantity is the unpaid part, so 3 ordered with 1 paid shows 2. Rows with no comanda
        ' number are left out, and the newest handover comes first.
        lRs.OpenService("SELECT Comanda.Comanda, Comanda.Mesa, Produto.Nome AS Itens, " &
                        "CAST(Comanda.Quantidade - Comanda.QuantidadePaga AS FLOAT) AS Quantidade, Comanda.DataEntrega " &
                        "FROM Comanda INNER JOIN Produto ON Produto.Codigo = Comanda.Produto " &
                        "WHERE Comanda.Comanda > 0 AND Comanda.Status = 40 " &
                        "ORDER BY Comanda.DataEntrega DESC", "Comanda", "GERAL")

        ' Each load replaces the whole list with a new view.
        ListBoxItensEntregues.ItemsSource = lRs.DataTable.DefaultView
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Close()
    End Sub

End Class
