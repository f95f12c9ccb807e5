Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The open comandas of a table (glMesaItens; 0 for the comandas without a table), of the delivery
''' list (-1) or of the pickup list (-2), with the customer, the order status and the value. Touching
''' a delivery or pickup order opens FrmStatusEntrega to change its status.
''' </summary>
Public Class MesaItens

    Public Sub New()
        InitializeComponent()
        ' FrmStatusEntrega shows its notice on this window's grid.
        pbFormMesaItens = Me
    End Sub

    Private Sub MesaItens_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Background = pbVetImagensTelaPrincipal(54)
        cmdFechar.Background = pbVetImagensTelaPrincipal(21)

        Select Case glMesaItens
            Case Enums.TipoMesa.TeleEntrega : txtTitulo.Text = "Tele Entrega"
            Case Enums.TipoMesa.VemBuscar : txtTitulo.Text = "Vem Buscar"
            Case Enums.TipoMesa.SemMesa : txtTitulo.Text = "Comandas Sem Mesa"
            Case Else : txtTitulo.Text = "Mesa " & glMesaItens
        End Select

        CarregaDados()
    End Sub

    Public Sub CarregaDados()
        Dim Rst As New Recordset
        Dim lsSQL As String
        ' As on the tables board: a website order still waiting for confirmation belongs to
        ' SiteItens, and a delivery order whose only option is a pick-up is in the pickup list.
        Dim lsSite As String = "(Tele.Origem = 1 AND Tele.StatusPedido = 0)"
        Dim lsRetirar As String = "(ISNULL(Tele.TeleEntrega, '') = '' AND ISNULL(Tele.Entrega, '') <> '')"

        lsSQL = "SELECT Comanda.Comanda, "
        lsSQL &= "CASE WHEN ISNULL(Tele.Nome, ISNULL(Buscar.Nome, '')) <> '' THEN ISNULL(Tele.Nome, Buscar.Nome) ELSE ISNULL(Forcli.Nome, '') END AS Cliente, "
        lsSQL &= "CASE ISNULL(Tele.StatusPedido, Buscar.StatusPedido) WHEN 0 THEN 'Aguardando liberação' WHEN 10 THEN 'Recusado' WHEN 20 THEN 'Confirmado' WHEN 30 THEN 'Em produção' WHEN 40 THEN 'Aguardando retirada' WHEN 50 THEN 'Saiu para entrega' WHEN 60 THEN 'Entregue' ELSE '' END AS StatusNome, "
        lsSQL &= "SUM(" & pbSqlValorItem & ") AS Total, "
        lsSQL &= If(glUF <> "SC", "'Visible'", "'Collapsed'") & " AS ValorVisibility "
        lsSQL &= "FROM Comanda "
        lsSQL &= "LEFT JOIN ComandaTeleEntrega Tele ON Tele.ComandaTeleEntrega = Comanda.Comanda "
        lsSQL &= "LEFT JOIN ComandaVemBuscar Buscar ON Buscar.ComandaVemBuscar = Comanda.Comanda "
        lsSQL &= "LEFT JOIN Forcli ON Forcli.Codigo = ISNULL(Tele.Cliente, Buscar.Cliente) "
        lsSQL &= pbSqlJoinAdicionais
        Select Case glMesaItens
            Case Enums.TipoMesa.TeleEntrega
                lsSQL &= "WHERE Tele.Controle IS NOT NULL AND NOT " & lsSite & " AND NOT " & lsRetirar & " "
            Case Enums.TipoMesa.VemBuscar
                lsSQL &= "WHERE Buscar.Controle IS NOT NULL OR (Tele.Controle IS NOT NULL AND NOT " & lsSite & " AND " & lsRetirar & ") "
            Case Else
                lsSQL &= "WHERE Tele.Controle IS NULL AND Buscar.Controle IS NULL AND Comanda.Mesa = " & ValorSQL(glMesaItens, Recordset.TP.Numerico) & " "
        End Select
        lsSQL &= "GROUP BY Comanda.Comanda, Tele.Nome, Tele.StatusPedido, Buscar.Nome, Buscar.StatusPedido, Forcli.Nome "
        lsSQL &= "ORDER BY Comanda.Comanda"

        Rst.OpenService(lsSQL, "Comanda")
        ListBoxMesaItens.ItemsSource = Rst.DataTable.DefaultView
    End Sub

    Private Sub ComandaButton_Click(sender As Object, e As RoutedEventArgs)
        ' Only delivery and pickup orders have a status to change.
        If glMesaItens <> Enums.TipoMesa.TeleEntrega And glMesaItens <> Enums.TipoMesa.VemBuscar Then Exit Sub

        Dim lFrmStatus As New FrmStatusEntrega(sender.DataContext("Comanda"), If(glMesaItens = Enums.TipoMesa.TeleEntrega, TipoComanda.TeleEntrega, TipoComanda.VemBuscar))
        lFrmStatus.ShowDialog()

        CarregaDados()
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Me.Close()
    End Sub

    Private Sub MesaItens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then Me.Close()
    End Sub

End Class
