' Runs a kitchen production screen that lists pending order items from the database, reloads them
' every five seconds with a DispatcherTimer, and lets the operator tap an item to move it to its
' next status. CarregaItensProducao builds a single SQL query, including computed columns for
' image paths, colors, widths and Visibility strings, and binds the result to the ListBox, so each
' row's DataContext carries everything the item template and the click handlers need. The inner
' buttons (sort, extras, print, table, scale) set fClicouBotaoInterno, and the item click handler
' skips its status change when that flag is set, then clears it. An undo sets fDesfazer, which
' makes the next item click skip its status change in the same way. The fMesa filter and the
' fOrdenar ordering are appended on every reload, so a table filter stays in place across timer
' refreshes.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports CentralCompumate.Net
Imports MessagingToolkit.Barcode
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.draw
Imports Toast

Public Class ProductionWindow

    ''' <summary>
    ''' Set after an undo; the next item click consumes it instead of advancing a status.
    ''' </summary>
    Private fDesfazer As Boolean
    ''' <summary>
    ''' Set by the inner row buttons so the item click handler skips its status change; that handler
    ''' always resets it.
    ''' </summary>
    Private fClicouBotaoInterno As Boolean
    ''' <summary>
    ''' SQL fragment appended to the WHERE clause: either empty or " and Mesa = n".
    ''' </summary>
    Private fMesa As String
    Private fOrdenar As String
    ''' <summary>
    ''' True while no table filter is active; CmdOrdenar toggles it, and CarregaItensProducao resets
    ''' it when the filtered list comes back empty.
    ''' </summary>
    Private fOrdemPadrao As Boolean
    Private ReadOnly fToast As Toast.Toast = New Toast.Toast
    ''' <summary>
    ''' Row count of the latest load, compared with the previous one to decide whether to play the
    ''' new-order sound.
    ''' </summary>
    Private fCountItens As Integer
    Private fCountItensAnterior As Integer

    ''' <summary>
    ''' Drives the periodic reload; Encerrar stops it before closing the window.
    ''' </summary>
    Private WithEvents TimerRefreshTime As New DispatcherTimer

    Public Sub New()

        ' YOUR CODE GOES BELOW THIS LINE
        ' ##############################

        Try
            InitializeComponent()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Fills the shared image array read just below, so it must run before the background is
        ' taken from it.
        CarregaImagens()

        sNovo.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Geral\bullet-red.png")

        sProducao.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Geral\bullet-yellow.png")

        Producao.Background = pbVetImagensTelaPrincipal(41)

        AjustaResolucao()

        ' The item template style is looked up by key in the window resources and assigned in
        ' code.
        Dim myCategoryStyle As Style = Me.Resources("ItensProducao")
        Me.ListBoxItensProducao.Style = myCategoryStyle

    End Sub

    ''' <summary>
    ''' Sets both the size and the minimum size to the global screen dimensions, so the window fills
    ''' the screen and cannot be shrunk.
    ''' </summary>
    Public Sub AjustaResolucao()

        Producao.MinWidth = glScreenWidth
        Producao.MinHeight = glScreenHeight

        Producao.Height = glScreenHeight
        Producao.Width = glScreenWidth

    End Sub

    Public Sub CarregaItensProducao()

        Dim lRecordSet As New Recordset
        Dim lSQLv1 As String = ""

        ' Restricts the list to the configured production sector when one is set.
        If glSetor <> Nothing Then lSQLv1 = " and Setor = " & glSetor & " "

        ' Correlated subquery that joins the item's extras into one text with FOR XML PATH; STUFF
        ' removes the leading ", ". Type 1 extras get a quantity prefix. For example, rows (Tipo
        ' 1, Qtde 2, Bacon) and (Tipo 0, Cebola) give "2 x Bacon, Cebola". With no extras the
        ' result is ''.
        glSQL2 = "isnull((select stuff(( select ', ' + Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + touchObservacao.Nome else touchObservacao.Nome end "
        glSQL2 += "from Comanda C "
        glSQL2 += "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL2 += "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
        glSQL2 += "where C.Controle = Comanda.Controle "
        glSQL2 += "for xml path ('') ), 1, 2, '')), '') "

        ' Quantidade is the unpaid remainder: 3 ordered with 1 paid shows 2. Tempo counts minutes
        ' since the order; it is blank at 0 minutes and "12 min" after twelve.
        glSQL1 = "select TouchSetorProducao.Codigo as Setor, SUBSTRING(Produto.Nome, 1, 80) as Itens, " &
            "Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, " &
            "Convert(float, Quantidade) - Convert(float, QuantidadePaga) as Quantidade, " &
            "Comanda.ValorUnitario, Comanda.Status, Comanda.Encerrada, Comanda.Data, Comanda.SequencialDia, " &
            "case DATEDIFF(MINUTE, Comanda.Data, GETDATE()) when 0 then '' else CONVERT(nvarchar(20), DATEDIFF(MINUTE, Comanda.Data, GETDATE())) + ' min' end as Tempo, " &
            "case isnull(Comanda.Observacao,'') when '' then '' else Comanda.Observacao end as Observacao "

        ' Arquivo uses min() because the query is grouped, so one image per product is picked.
        ' Largura is computed before concatenation: a 1920 screen gives 640 - 34 = 606.
        glSQL1 &= ",('" & glCommander.Path & "\Imagens\" & If(glUtilizarImagensProcessadas, "tn_", "") &
            "' + min(produtoarquivo.Arquivo)) as Arquivo, " & CInt(glScreenWidth / 3) - 34 & " as Largura, '" &
            glCommander.Path & "\Skin\Botoes\cmdDesfazer2.png" & "' as Desfazer, '" & glCommander.Path & "\Skin\Botoes\cmdOrdenar.png" & "' as Ordenar, '" &
            glCommander.Path & "\Skin\Botoes\cmdImprimir.png" & "' as Imprimir, '" & glCommander.Path & "\Skin\Botoes\cmdAdicionais.png" &
            "' as ListaAdicionais, "

        glSQL1 &= "('" & glCommander.Path & "\Skin\Geral\balanca.png" & "') as Balanca, "

        ' Muda a Cor do Texto do Tempo
        glSQL1 &= "case Status when 10 then '#FFFFFF00' Else '#EF9A9A' End as Cor, "
        ' Undo is offered only on items that are in production.
        glSQL1 &= "case Status when 10 then 'Visible' Else 'Hidden' End as Visibility_Desfazer, "

        ' A CRLF is prepended so the extras appear on their own line in the template; CmdImprimir
        ' strips line breaks again before printing.
        glSQL1 &= "case " & glSQL2 & " when '' then '' else CHAR(13)+CHAR(10) + " & glSQL2 &
            " end as Adicionais, "

        ' The extras button shows when the item has extras or an observation.
        glSQL1 &= "case " & glSQL2 & " when '' then (case isnull(Comanda.Observacao, '') when '' then 'Hidden' else 'Visible' end) else 'Visible' end as Visibility_ListaAdicionais, "

        glSQL1 &= "'Hidden' as Visibility_Imprimir "

        ' Same arithmetic as Largura: 1920 gives 640 - 134 = 506.
        glSQL1 &= ", " & CInt(glScreenWidth / 3) - 134 & " as LarguraAdicionaisObservacao, "

        '#####################################################################################
        '### Aqui Implementa o Sistema de Alerta do Numero da Comanda Original Trasferida
        glSQL1 &= "Case when Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) > 0 " &
            "then 'Visible' " &
            "else 'Collapsed' " &
            "end as ComandaMesaOrigemVisibility, "

        ' Origin comanda and table of a transferred item, 0 when no transfer row exists; these
        ' match the Visibility column above.
        glSQL1 &= "Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) as ComandaOrigem, "
        glSQL1 &= "Isnull((Select MesaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By MesaOrigem), 0) as MesaOrigem, "
        '#####################################################################################

        glSQL1 &= "BalancaTipo, " &
            "CASE WHEN BalancaTipo = 'P' THEN 'Visible' ELSE 'Collapsed' END AS Visibility_BalancaTipo "

        ' The inner joins keep only products whose category is active and assigned to this
        ' terminal. The image and sector joins are left joins, so products lacking them still
        ' appear.
        glSQL1 &= "from Comanda " &
            "inner Join Produto on Produto.Codigo = Comanda.Produto " &
            "left Join ProdutoArquivo on produtoarquivo.produto = produto.codigo And produtoarquivo.tipo = 0 " &
            "inner join TouchProdutoCategoriaItem on TouchProdutoCategoriaItem.Produto = Produto.Codigo and TouchProdutoCategoriaItem.InativoLocal = 0 " &
            "inner join TouchProdutoCategoriaTerminal on TouchProdutoCategoriaTerminal.Categoria = TouchProdutoCategoriaItem.Categoria and TouchProdutoCategoriaTerminal.Terminal = " & glTerminal & " " &
            "left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto " &
            "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "

        ' Closed items are listed with status 0, 10, 20 or 21, open ones only with 10, 20 or 21.
        ' Status 30 and above never appear, so an item finished in TrocaCor drops off on the next
        ' load.
        glSQL1 &= "where Comanda.Comanda > 0 and Produzido <> 0 and ((Encerrada = 1 and status IN (0,10,20,21)) or (encerrada = 0 and status IN (10,20,21))) " & fMesa & " " & lSQLv1

        ' Must list every non-aggregated select column, including the repeated Tempo expression,
        ' because Arquivo is aggregated.
        glSQL1 &= "group by Produto.Nome, Comanda.Controle, Comanda.Comanda, Comanda.Mesa, " &
            "Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Status, Comanda.Encerrada, Comanda.Data, Comanda.SequencialDia, " &
            "case DATEDIFF(MINUTE, Comanda.Data, GETDATE()) when 0 then '' else CONVERT(nvarchar(20), DATEDIFF(MINUTE, Comanda.Data, GETDATE())) + ' min' end, " &
            "Comanda.Observacao, TouchSetorProducao.Codigo, BalancaTipo "

        glSQL1 &= fOrdenar


        ' Runs the assembled query and fills lRecordSet.
        OpenService(lRecordSet, glSQL1, "Comanda", "GERAL", False, True, 0)

        ' When the filtered table has nothing left, the filter is dropped so the next load lists
        ' all tables again, and the next sort tap filters again.
        If lRecordSet.EOF Then
            fMesa = ""
            fOrdemPadrao = True
        End If

        ' Each row is a DataRowView, which is why the handlers read values with
        ' sender.DataContext("Column").
        ListBoxItensProducao.ItemsSource = lRecordSet.DataTable.DefaultView

        Me.fCountItens = lRecordSet.RecordCount

        ' The sound plays only when the count grows: 4 to 5 plays it, 5 to 4 does not. The
        ' previous count starts at 0, so a first load with items also plays it.
        If Me.fCountItens > Me.fCountItensAnterior Then
            PlayBackgroundSoundFile("toque.wav", AudioPlayMode.Background, 3)
        End If
        Me.fCountItensAnterior = Me.fCountItens

    End Sub

    ''' <summary>
    ''' Status 100 makes TrocaCor put the item back to 0 and the delivery order back to 20.
    ''' fDesfazer is set so the item click that follows is ignored.
    ''' </summary>
    Private Sub CmdDesfazer_Click(sender As Object, e As RoutedEventArgs)

        TrocaCor(sender, e, 100)
        CarregaItensProducao()
        fDesfazer = True

    End Sub

    Private Sub ItensProducaoButton_Click(sender As Object, e As RoutedEventArgs)

        If Not fClicouBotaoInterno Then

            On Error Resume Next
            ' If the row value can't be read, lStatus stays 0, which TrocaCor treats as "start
            ' production".
            Dim lStatus As Byte = sender.datacontext("Status")
            On Error GoTo Err_Produto

            If Not fDesfazer Then
                TrocaCor(sender, e, lStatus)
                CarregaItensProducao()
            Else
                fDesfazer = False

            End If

        End If
        ' Cleared on every call, so each inner button suppresses at most one item click.
        fClicouBotaoInterno = False

        Exit Sub

Err_Produto:
        MsgBox("Função ItensProducaoButton_Click" & vbNewLine &
               "Erro: " & Err.Number & vbNewLine & Err.Description,
               MsgBoxStyle.Critical, "Erro")

    End Sub

    ''' <summary>
    ''' Status transitions keyed by the current status. 0, 20 and 21 go to 10 with a start time; 101
    ''' goes to 10 without one; 10 goes to 30 with an end time; 30 goes to 40 with a delivery time;
    ''' 100 and 102 go back to 0. For example, tapping an item at 10 sets it to 30, and it leaves
    ''' the list on the next load.
    ''' </summary>
    Sub TrocaCor(bySender As Object, byE As RoutedEventArgs, byStatus As Byte)

        Dim lComandaTeleEntrega As Integer
        Dim lControleItem As Double

        On Error Resume Next

        ' Read with errors ignored, so a missing value leaves 0 in the WHERE clause.
        lComandaTeleEntrega = bySender.datacontext("Comanda")
        lControleItem = bySender.datacontext("Controle")

        On Error GoTo Err_TrocaCor

        Select Case byStatus
            Case 0, 20, 21
                ExecuteService("Update Comanda set status = 10, DataProducaoIni = GetDate() Where Controle = " &
                               lControleItem, "GERAL", Guid.NewGuid(), False, True)

                ' The matching delivery order, looked up by comanda number, is marked as status 30
                ' together with the operator.
                ExecuteService("update ComandaTeleEntrega set StatusPedido = 30, DataAlt = GETDATE(), DataTransmissao = GETDATE(), OperadorAlt =" & glCommander.Operador & " where ComandaTeleEntrega = " & lComandaTeleEntrega, "GERAL", Guid.NewGuid(), False, True)

            Case 101
                ExecuteService("Update Comanda set status = 10 Where Controle = " &
                               lControleItem, "GERAL", Guid.NewGuid(), False, True)

                ExecuteService("update ComandaTeleEntrega set StatusPedido = 30 where ComandaTeleEntrega = " & lComandaTeleEntrega, "GERAL", Guid.NewGuid(), False, True)

            Case 10
                ExecuteService("Update Comanda set status = 30, DataProducaoFim = GetDate() Where Controle = " &
                               lControleItem, "GERAL", Guid.NewGuid(), False, True)

            Case 30
                ExecuteService("Update Comanda set status = 40, DataEntrega = GetDate() Where Controle = " &
                               lControleItem, "GERAL", Guid.NewGuid(), False, True)

            Case 100, 102
                ExecuteService("Update Comanda set status = 0 Where Controle = " &
                               lControleItem, "GERAL", Guid.NewGuid(), False, True)

                ExecuteService("update ComandaTeleEntrega set StatusPedido = 20, DataAlt = GETDATE(), DataTransmissao = GETDATE(), OperadorAlt =" & glCommander.Operador & " where ComandaTeleEntrega = " & lComandaTeleEntrega, "GERAL", Guid.NewGuid(), False, True)

            ' Any other status only shows a message and changes nothing.
            Case Else
                MsgBox("Entregue [Não Mostrar]", MsgBoxStyle.Information, "Mensagem")

        End Select

        Exit Sub

Err_TrocaCor:
        MsgBox("Função TrocaCor" & vbNewLine &
               "Erro: " & Err.Number & vbNewLine & Err.Description,
               MsgBoxStyle.Critical, "Erro")

    End Sub

    Private Sub Producao_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Input.Key.Escape Then
            Encerrar()
        End If

    End Sub

    ''' <summary>
    ''' Option 1 asks for confirmation and then ends the whole application. The default closes only
    ''' this window.
    ''' </summary>
    Public Sub Encerrar(Optional byOption As Byte = 0)

        If byOption = 1 Then
            ' With OnExplicitShutdown, Shutdown then ends the whole application, not
            ' just this window.
            If ExibeMensagem("Deseja encerrar a aplicação?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then Windows.Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown : Windows.Application.Current.Shutdown()

        Else
            ' Stopped first so a pending tick does not reload after the window closes.
            TimerRefreshTime.Stop()
            Me.Close()

        End If

    End Sub

    Private Sub Producao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Resets the filter state and sets the default ordering before the first load uses them.
        fClicouBotaoInterno = False
        fMesa = ""
        fOrdenar = "order by Data, Mesa"
        fOrdemPadrao = True

        ' Clears the shared print fields that CmdImprimir fills.
        pbPrintMesa = ""
        pbPrintComanda = ""
        pbPrintItem = ""
        pbPrintAdicionais = ""
        pbPrintObs = ""

        cmdFechar.Background = New ImageBrush(New BitmapImage(New Uri(glCommander.Path & "\Skin\Botoes\close.png", UriKind.Relative)))
        cmdSettings.Background = New ImageBrush(New BitmapImage(New Uri(glCommander.Path & "\Skin\Botoes\service_manager.png", UriKind.Relative)))

        VerificaImprimir()

        CarregaItensProducao()

        ' The list reloads every 5 seconds.
        TimerRefreshTime.Interval = New TimeSpan(0, 0, 5)
        TimerRefreshTime.Start()

    End Sub

    Private Sub TimerRefreshTimeTick(sender As Object, e As EventArgs) Handles TimerRefreshTime.Tick

        CarregaItensProducao()

    End Sub

    Private Sub Producao_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyUp

        ' Ctrl+C opens the configuration, with the same permission check as the settings button.
        If (Keyboard.IsKeyDown(Input.Key.LeftCtrl) Or Keyboard.IsKeyDown(Input.Key.RightCtrl)) And e.Key = Input.Key.C Then

            Dim mAcessaConfigFrm = New ConfiguracaoRetaguarda
            mAcessaConfigFrm.Owner = Me

            If OperadorPodeExcluirItem() Then mAcessaConfigFrm.ShowDialog() Else ExibeMensagem("Operador não tem Permissão para acessar as Configurações!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)

        End If

    End Sub

    ''' <summary>
    ''' The first tap filters the list by the tapped row's table (Mesa 7 appends " and Mesa = 7");
    ''' the next tap removes the filter.
    ''' </summary>
    Private Sub CmdOrdenar_Click(sender As Object, e As RoutedEventArgs)

        On Error Resume Next

        If fOrdemPadrao Then
            fMesa = " and Mesa = " & sender.DataContext("Mesa")
            fOrdemPadrao = False
        Else
            fMesa = ""
            fClicouBotaoInterno = False
            fOrdemPadrao = True
        End If

        ' Set on both branches, so the item click that follows is ignored.
        fClicouBotaoInterno = True

        CarregaItensProducao()

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Opens the extras dialog for the row, with labels such as "2 x Pizza" and "MESA 7 - Comanda
    ''' 15".
    ''' </summary>
    Private Sub CmdAdicionais_Click(sender As Object, e As RoutedEventArgs)

        fClicouBotaoInterno = True

        Dim myProduto As New ItensAdicionaisPedido
        On Error Resume Next
        myProduto.pbComandaControle = sender.DataContext("Controle")
        myProduto.pbProduto = sender.DataContext("Quantidade") & " x " & sender.DataContext("Itens")
        myProduto.pbMesa = "MESA " & sender.DataContext("Mesa") & " - Comanda " & sender.DataContext("Comanda")
        On Error GoTo 0
        myProduto.Owner = Me
        myProduto.ShowDialog()

    End Sub

    ''' <summary>
    ''' Copies the row into the shared print fields, builds the ticket, sends it straight to the
    ''' local printer, then shows a toast with the table and comanda.
    ''' </summary>
    Private Sub CmdImprimir_Click(sender As Object, e As RoutedEventArgs)

        fClicouBotaoInterno = True

        On Error Resume Next
        pbPrintMesa = sender.DataContext("Mesa")
        pbPrintComanda = sender.DataContext("Comanda")
        pbPrintQtdeItens = sender.DataContext("Quantidade")
        pbPrintItem = sender.DataContext("Itens")
        ' Line breaks are removed, including the CRLF that the query puts before the extras.
        pbPrintAdicionais = Replace(sender.DataContext("Adicionais"), vbNewLine, "")
        pbPrintObs = Replace(sender.DataContext("Observacao"), vbNewLine, "")
        pbPrintDataHora = Convert.ToDateTime(sender.DataContext("Data")).ToString("dd/MM/yyyy HH:mm:ss")
        pbPrintSetor = sender.DataContext("Setor")
        On Error GoTo 0

        On Error GoTo Err_PrintComanda2

        RawPrinterHelper.EnviarMsgParaImpressora(MontaImpressao_ImpressoraLocal2(pbPrintComanda, pbPrintMesa, pbPrintQtdeItens, pbPrintItem, pbPrintAdicionais, pbPrintObs, pbPrintSetor, sender.DataContext("SequencialDia")))

        MSGToastJanela(myGrid, fToast, "MESA: " & pbPrintMesa & vbNewLine &
                   "COMANDA: " & pbPrintComanda, CType(0, Toast.Toast.ToastDuration), 36, 600, 120, New Thickness(0, 0, 0, 150))


        On Error GoTo 0

        Exit Sub

Err_PrintComanda2:
        MsgBox("Função cmdImprimir_Click" & vbNewLine &
               "Erro: " & Err.Number & vbNewLine & Err.Description,
               MsgBoxStyle.Critical, "Erro")

    End Sub

    ''' <summary>
    ''' Opens the table items screen for the row's table. TeleEntrega or VemBuscar replace the table
    ''' number when the comanda is a delivery or a pickup. The list reloads after the screen closes.
    ''' </summary>
    Private Sub MesaButton_Click(sender As Object, e As RoutedEventArgs)

        Dim lComanda As Double

        fClicouBotaoInterno = True

        On Error Resume Next
        glMesaItens = sender.DataContext("mesa")
        lComanda = sender.DataContext("Comanda")
        On Error GoTo 0

        On Error GoTo Err_AbrirTelaMesaItens

        If VerificaTeleEntrega(lComanda) Then
            glMesaItens = Enums.TipoMesa.TeleEntrega
        End If

        If VerificaVemBuscar(lComanda) Then
            glMesaItens = Enums.TipoMesa.VemBuscar
        End If

        AbrirTelaMesaItens(Me)
        CarregaItensProducao()

        Exit Sub

Err_AbrirTelaMesaItens:
        MsgBox("Função MesaButton_Click" & vbNewLine &
               "Erro: " & Err.Number & vbNewLine & Err.Description,
               MsgBoxStyle.Critical, "Erro")

    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs)

        Encerrar()

    End Sub

    Private Sub CmdSettings_Click(sender As Object, e As RoutedEventArgs)

        Dim mAcessaConfigFrm = New ConfiguracaoRetaguarda
        mAcessaConfigFrm.Owner = Me

        If OperadorPodeExcluirItem() Then mAcessaConfigFrm.ShowDialog() Else ExibeMensagem("Operador não tem Permissão para acessar as Configurações!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)

    End Sub

    ''' <summary>
    ''' Only acts on items weighed by scale (BalancaTipo 'P'). The shared flag is set to True before
    ''' the weighing dialog opens, and the list reloads only if it is still True afterwards. Errors
    ''' are shown as a toast instead of a message box.
    ''' </summary>
    Private Sub BtPeso_Click(sender As Object, e As RoutedEventArgs)

        fClicouBotaoInterno = True

        On Error Resume Next
        Dim lControleItem As Double = sender.DataContext("Controle")
        Dim lStatus As Byte = sender.DataContext("Status")
        Dim lNomeProd As String = sender.DataContext("Itens")
        On Error GoTo 0

        On Error GoTo Err_BtPeso

        If UCase(sender.DataContext("BalancaTipo")) = "P" Then
            ' Toque na Balança
            glAtualizarPeso = True
            Dim lProdutoBalancaBaixaFRM As New ProdutoBalancaBaixa With {.fControleItemPesoBaixa = lControleItem, .fNomeProdutoPesoBaixa = lNomeProd}
            lProdutoBalancaBaixaFRM.Owner = Me
            lProdutoBalancaBaixaFRM.ShowDialog()

            If glAtualizarPeso Then CarregaItensProducao()

        End If

        Exit Sub

Err_BtPeso:
        MSGToast(fToast, Err.Description, CType(0, Toast.Toast.ToastDuration), 36, 600, New Thickness(0, 0, 0, 10), 0)

    End Sub

End Class
