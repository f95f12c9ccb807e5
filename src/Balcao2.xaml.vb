Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' The second counter screen: one tile per comanda with its items in the kitchen (status 10, 20,
''' 21) or finished (30), reloaded every 5 seconds; yellow while any is in the kitchen, green when
''' all are finished. A tap on a tile hands over its finished items (status 40, Entregue).
''' </summary>
Public Class SecondCounterScreen

    Public Sub New()
        InitializeComponent()
        AtualizaTelaBalcao(Me, AddressOf CarregaItensBalcao2)
    End Sub

    Public Sub CarregaItensBalcao2()
        Dim lRs As New Recordset
        Dim lComandas As New List(Of Classes.PbCComandaBalcao2)

        lRs.OpenService("SELECT Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Produto.Nome AS Itens, " &
                        "CAST(Comanda.Quantidade - Comanda.QuantidadePaga AS FLOAT) AS Quantidade, Comanda.Status, Comanda.Data " &
                        "FROM Comanda INNER JOIN Produto ON Produto.Codigo = Comanda.Produto " &
                        "WHERE Comanda.Comanda > 0 AND Comanda.Status IN (10, 20, 21, 30) " &
                        "ORDER BY Comanda.Data, Comanda.Controle", "Comanda", "GERAL")

        For Each lItem As DataRowView In lRs.DataTable.DefaultView
            Dim lNumero As Integer = lItem("Comanda")
            Dim lComanda As Classes.PbCComandaBalcao2 = lComandas.Find(Function(c) c.Comanda = lNumero)

            If lComanda Is Nothing Then
                ' This screen has no undo: Desfazer empty and hidden.
                lComanda = New Classes.PbCComandaBalcao2(lItem("Data"), "", lItem("Mesa"), CInt(glScreenWidth / 4) - 17, 30, Brushes.LightGreen, "", "Collapsed", New ArrayList,
                                                         comanda:=lNumero, mesaInfo:="MESA " & lItem("Mesa") & " - Comanda " & lNumero)
                lComandas.Add(lComanda)
            End If

            lComanda.ArrayItens.Add(lItem)
            If lItem("Status") <> 30 Then
                lComanda.Status = 10
                lComanda.Cor = Brushes.Yellow
            End If
        Next

        ListBoxComandasBalcao.ItemsSource = lComandas
    End Sub

    Private Sub ComandaBalcaoButton_Click(sender As Object, e As RoutedEventArgs)
        For Each lItem As DataRowView In sender.DataContext.ArrayItens
            If lItem("Status") = 30 Then EntregaItemComanda(lItem("Controle"))
        Next
        CarregaItensBalcao2()
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Close()
    End Sub

End Class
