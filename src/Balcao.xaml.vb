Imports System.Windows

''' <summary>
''' The counter: the items the kitchen has finished (status 30, AguardandoEntrega), reloaded every
''' 5 seconds. A tap on an item hands it over (status 40, Entregue).
''' </summary>
Public Class CounterWindow

    Public Sub New()
        InitializeComponent()
        AtualizaTelaBalcao(Me, AddressOf CarregaItensBalcao)
    End Sub

    Public Sub CarregaItensBalcao()
        Dim lRs As New Recordset

        lRs.OpenService("SELECT Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Produto.Nome AS Itens, " &
                        "CAST(Comanda.Quantidade - Comanda.QuantidadePaga AS FLOAT) AS Quantidade, Comanda.Observacao " &
                        "FROM Comanda INNER JOIN Produto ON Produto.Codigo = Comanda.Produto " &
                        "WHERE Comanda.Comanda > 0 AND Comanda.Status = 30 " &
                        "ORDER BY Comanda.Data, Comanda.Mesa", "Comanda", "GERAL")

        ListBoxItensBalcao.ItemsSource = lRs.DataTable.DefaultView
    End Sub

    Private Sub ItensBalcaoButton_Click(sender As Object, e As RoutedEventArgs)
        EntregaItemComanda(sender.DataContext("Controle"))
        CarregaItensBalcao()
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Close()
    End Sub

End Class
