Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Weighs an item for the open comanda: the scale's weight is shown as it is read, and touching a
''' weighed product (BalancaTipo "P") adds it to the comanda with that weight at its price. With no
''' comanda open, its number is asked first.
''' </summary>
Public Class ScaleWindow

    ''' <summary>
    ''' Passed to IniciaBalanca and FinalizaBalanca; its tick reads the scale and refreshes the
    ''' weight text.
    ''' </summary>
    Private WithEvents fTimer As New Timer With {.Interval = 300}

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim lProdutos As New Recordset

        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        Background = pbVetImagensTelaPrincipal(56)

        ' The rows of this view are the DataContext of each product button, from which
        ' ProdutoButton_Click takes Codigo and ExPrecoVenda.
        lProdutos.OpenService("SELECT Codigo, Nome, ExPrecoVenda FROM Produto WHERE BalancaTipo = 'P' ORDER BY Nome", "Produto", "GERAL")
        ListBoxProdutos.ItemsSource = lProdutos.DataTable.DefaultView

        ' Copies the port configured for this screen into the shared scale port before the scale
        ' is set up.
        glPortaSerialBalanca = glAutoPesoConfigPortaSerialBalanca
        Try
            BuscaModeloBalanca()
            IniciaBalanca(fTimer, Me)
        Catch ex As Exception
            ExibeMensagem("Erro Iniciando Balança" & vbCrLf & ex.Message, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            Close()
        End Try
    End Sub

    Private Sub FTimer_Tick(sender As Object, e As EventArgs) Handles fTimer.Tick
        ' Off while reading, so a slow answer does not stack up ticks.
        fTimer.Stop()
        BuscaDadosBalanca(txtBalanca)
        ' Shown only when stable and positive: the weight is multiplied by 1000 and truncated, so
        ' 0.4567 becomes "456g"; otherwise blank.
        txtPeso.Text = If(glBalancaEstavelComPesoPositivo, Fix(glPesoBalanca * 1000) & "g", "")
        fTimer.Start()
    End Sub

    Private Sub ProdutoButton_Click(sender As Object, e As RoutedEventArgs)
        Dim lItem As New Recordset
        ' Captured at the click, so the inserted quantity is this reading even if later ticks
        ' change the global while the comanda dialog is open.
        Dim lPeso As Decimal = glPesoBalanca

        If Not glBalancaEstavelComPesoPositivo Then
            ExibeMensagem("Aguarde o peso estabilizar na balança!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
            Exit Sub
        End If

        ' Zero means no comanda is open; if the dialog leaves it at zero, nothing is inserted.
        If pbComanda = 0 Then
            Dim lComanda As New FrmComandaAutoPeso
            lComanda.ShowDialog()
            If pbComanda = 0 Then Exit Sub
        End If

        lItem.Add("Quantidade", lPeso, Recordset.TP.Numerico)
        lItem.Add("Comanda", pbComanda, Recordset.TP.Numerico)
        lItem.Add("Mesa", pbMesa, Recordset.TP.Numerico)
        ' Late-bound read of the clicked product's row.
        lItem.Add("Produto", sender.DataContext("Codigo"), Recordset.TP.Numerico)
        lItem.Add("ValorUnitario", sender.DataContext("ExPrecoVenda"), Recordset.TP.Numerico)
        lItem.Add("Data", "GETDATE()", Recordset.TP.TPFunction)
        lItem.Add("Vendedor", glVendedor, Recordset.TP.Numerico)
        ' The delivery flag is added only when a delivery comanda is set.
        If pbComandaTeleEntrega > 0 Then lItem.Add("TeleEntrega", 1, Recordset.TP.Numerico)
        glCommander.AtribuirDataOperador(lItem)
        ' A new Guid is passed with each insert.
        ExecuteServiceID("INSERT INTO Comanda " & lItem.Insert(), "GERAL", Guid.NewGuid)

        ' One weighed item per window: it closes after the insert.
        Close()
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Close()
    End Sub

    Private Sub ScaleWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then Close()
    End Sub

    Private Sub ScaleWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Every close path ends here (cancel, Escape, after an insert, setup failure), so the
        ' scale is released with the same timer it was started with.
        FinalizaBalanca(fTimer, Me)
    End Sub

End Class
