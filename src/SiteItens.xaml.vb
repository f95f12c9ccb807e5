Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The website orders waiting for confirmation (Origem 1, StatusPedido 0), with the customer and
''' the value: each is confirmed as the automatic acceptance confirms it, or refused.
''' </summary>
Public Class SiteItens

    Private Sub SiteItens_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Background = pbVetImagensTelaPrincipal(54)
        cmdFechar.Background = pbVetImagensTelaPrincipal(21)

        CarregaDados()
    End Sub

    ''' <summary>
    ''' Called on load and after each confirm or refuse, so handled orders drop out of the list.
    ''' </summary>
    Public Sub CarregaDados()
        Dim Rst As New Recordset
        Dim lsSQL As String

        lsSQL = "SELECT Comanda.Comanda, "
        ' Uses the delivery record's name when not empty, else the linked customer's name; the
        ' LEFT JOIN can leave that null, hence ISNULL to an empty string.
        lsSQL &= "CASE WHEN Tele.Nome <> '' THEN Tele.Nome ELSE ISNULL(Forcli.Nome, '') END AS Cliente, "
        lsSQL &= "SUM(" & pbSqlValorItem & ") AS Total, "
        ' Built in SQL as a literal per row: 'Collapsed' when glUF is "SC", 'Visible' otherwise,
        ' for the value's visibility binding.
        lsSQL &= If(glUF <> "SC", "'Visible'", "'Collapsed'") & " AS ValorVisibility "
        lsSQL &= "FROM Comanda "
        lsSQL &= "INNER JOIN ComandaTeleEntrega Tele ON Tele.ComandaTeleEntrega = Comanda.Comanda "
        lsSQL &= "LEFT JOIN Forcli ON Forcli.Codigo = Tele.Cliente "
        lsSQL &= pbSqlJoinAdicionais
        ' Only website orders still at status 0 on open comandas.
        lsSQL &= "WHERE Tele.Origem = 1 AND Tele.StatusPedido = 0 AND Comanda.Encerrada = 0 "
        ' The names are grouped because they appear in the select beside the sum.
        lsSQL &= "GROUP BY Comanda.Comanda, Tele.Nome, Forcli.Nome "
        lsSQL &= "ORDER BY Comanda.Comanda"

        Rst.OpenService(lsSQL, "Comanda")
        ListBoxSiteItens.ItemsSource = Rst.DataTable.DefaultView
    End Sub

    Private Sub CmdConfirmar_Click(sender As Object, e As RoutedEventArgs)
        ' The comanda number comes from the row behind the clicked button.
        AceitarPedido(sender.DataContext("Comanda"))
        CarregaDados()
    End Sub

    Private Sub CmdRecusar_Click(sender As Object, e As RoutedEventArgs)
        ' A refusal runs only when the user answers yes; the list is reloaded only then.
        If ExibeMensagem("Deseja realmente RECUSAR o pedido " & sender.DataContext("Comanda") & "?", TipoMensagemMSGBOX.SimNao, TipoMensagemIconeMSGBOX.Alerta) Then
            RecusarPedido(sender.DataContext("Comanda"))
            CarregaDados()
        End If
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Me.Close()
    End Sub

    Private Sub SiteItens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then Me.Close()
    End Sub

End Class
