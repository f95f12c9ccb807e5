' Handles the touch main window's menu, table, order-item and paging buttons in the
' PrincipalWindow class. Most handlers close PopupMenu, open a modal window with ShowDialog, and
' once it returns refresh the totals, item list and layout through AtualizaTotal, AtualizaItens
' and GridPrincipal.UpdateLayout. Selection highlighting is shared state: a click stores the
' clicked Border in fToggleButtonMesas or fToggleButtonItemComanda and its visible text in
' fTxtMesas or fTxtItemComanda. The mouse-leave handlers repaint a border white only when its text
' differs from the stored one, so the selected entry stays lit until the click handler clears
' these fields. The page buttons move fPaginaAtual within 1 to fPaginas and reload the current
' category.
Imports System.Data.OleDb
Imports CentralCompumate.Net
Imports MessagingToolkit.Barcode

Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Partial Public Class PrincipalWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Opens the additions dialog for the clicked order item. Sender is read late-bound through its
    ''' DataContext, so the button's DataContext must expose Produto, Controle and Tamanho columns.
    ''' </summary>
    Private Sub ItensAdicionais_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        RemoveTempoTimerComandas()

        ' Set before the dialog opens so MudaCorBackgroundListBoxItemItemComandaOnLeave leaves the
        ' highlight alone while the modal window covers the item; it is set back to False at the
        ' end.
        fTelaAdicionaisAberta = True

        Dim btn As Controls.Button = DirectCast(sender, Controls.Button)

        fToggleButtonItemComanda = CType(btn.FindName("bckBtnItemComanda"), System.Windows.Controls.Border)

        fToggleButtonItemComanda.Background = glFontFillColor

        Dim runQtd = CType(fToggleButtonItemComanda.FindName("runQuantidade"), System.Windows.Documents.Run)
        Dim runNome = CType(fToggleButtonItemComanda.FindName("runNome"), System.Windows.Documents.Run)

        ' Uses the same "quantity x name" format that the leave handler rebuilds for comparison;
        ' for example, runs "2" and "X" give "2 x X".
        fTxtItemComanda = runQtd.Text & " x " & runNome.Text

        ' The flavour layout is used only when glUtilizarLayoutSabor is on and SoNumeros returns a
        ' non-empty result for the item's Tamanho; every other item gets the plain additions
        ' window.
        If glUtilizarLayoutSabor And glCommander.SoNumeros(sender.datacontext("Tamanho"), "") <> "" Then

            Dim ObjPDVSabor As New ItensAdicionaisSabores

            ObjPDVSabor.pbProduto = sender.datacontext("Produto")
            ObjPDVSabor.pbComandaControle = sender.datacontext("Controle")
            ObjPDVSabor.Owner = Me
            ObjPDVSabor.ShowDialog()
        Else

            Dim ObjPDV As New ItensAdicionaisPedido

            ObjPDV.pbProduto = sender.datacontext("Produto")
            ObjPDV.pbComandaControle = sender.datacontext("Controle")
            ObjPDV.Owner = Me
            ObjPDV.ShowDialog()
        End If

        ' ShowDialog blocks, so these refreshes run only after the dialog closes and pick up
        ' whatever it changed.
        AtualizaTotal()
        AtualizaItens()

        GridPrincipal.UpdateLayout()

        ' Clearing the selection fields lets later leave events repaint this border white again.
        fToggleButtonItemComanda = Nothing
        fTxtItemComanda = ""
        fTelaAdicionaisAberta = False

    End Sub

    ''' <summary>
    ''' Translates the clicked table button into glMesaItens, then either prints a report or opens
    ''' that table's items.
    ''' </summary>
    Private Sub MesasButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim Mesa As String = ""
        ' Errors while reading the DataContext are skipped, which leaves Mesa as an empty string.
        On Error Resume Next

        Mesa = sender.datacontext("Mesa")

        ' A label containing digits is stored as the table itself. The fixed labels map to
        ' TipoMesa values or to the codes -4, -5 and -6 tested further down, and the open-tables
        ' label only matches with its embedded CrLf.
        If Len(glCommander.SoNumeros(Mesa, "")) > 0 Then
            glMesaItens = Mesa
        Else
            If Mesa = "Tele Entrega" Then
                glMesaItens = Enums.TipoMesa.TeleEntrega
            Else
                If Mesa = "Vem Buscar" Then
                    glMesaItens = Enums.TipoMesa.VemBuscar
                Else
                    If Mesa = "Site" Then
                        glMesaItens = Enums.TipoMesa.Site
                    Else
                        If Mesa = "Transferências entre Mesas" Then
                            glMesaItens = -4
                        Else
                            If Mesa = "Conferência de Mesa" Then
                                glMesaItens = -5
                            Else
                                If Mesa = "Mesas" & vbCrLf & "Abertas" Then
                                    glMesaItens = -6
                                Else
                                    glMesaItens = Enums.TipoMesa.SemMesa
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' From here on, any runtime error jumps to Trata_Erro and is shown in a message box
        ' instead of propagating.
        On Error GoTo Trata_Erro

        ' Repaints the previously selected table border white before the new one is stored.
        If Not fToggleButtonMesas Is Nothing Then
            fToggleButtonMesas.Background = Brushes.White
        End If

        Dim btn As Controls.Button = DirectCast(sender, Controls.Button)

        fToggleButtonMesas = CType(btn.FindName("bckBtnMesas"), System.Windows.Controls.Border)

        fToggleButtonMesas.Background = glFontFillColor

        Dim txtCabecalhoMesa = CType(fToggleButtonMesas.FindName("txtCabecalhoMesa"), System.Windows.Controls.TextBlock)
        Dim txtMesa = CType(fToggleButtonMesas.FindName("txtMesa"), System.Windows.Controls.TextBlock)

        ' Stored as header plus number, the same concatenation that
        ' MudaCorBackgroundListBoxItemMesasOnLeave compares against.
        fTxtMesas = txtCabecalhoMesa.Text & txtMesa.Text

        ' -6 prints all open tables, -5 prints one table's check, and -4 prints transfers; any
        ' other value opens the items screen.
        If glMesaItens = -6 Then

            If ExibeMensagem("Deseja realmente imprimir TODAS as Mesas/Comandas Abertas?", TipoMensagemMSGBOX.SimNao, TipoMensagemIconeMSGBOX.Alerta) = True Then

                Call Imprimir_Relatorio_Gerencial_Mesas_Abertas(glTerminal)

            End If

        Else
            If glMesaItens = -5 Then

                Dim lcMesaConferencia = ExibeMensagemInputBox("Digite o nº da Mesa para imprimir a Conferência:", "")

                ' A Nothing result and an empty string both end the handler without printing.
                If lcMesaConferencia = Nothing Then
                    Exit Sub
                End If

                If lcMesaConferencia.Length = 0 Then
                    Exit Sub
                End If

                ' The number is accepted only when SoNumeros returns a non-empty string as long as
                ' the input; otherwise "Mesa inválida!" is shown.
                If glCommander.SoNumeros(lcMesaConferencia, "").Length = lcMesaConferencia.Length And glCommander.SoNumeros(lcMesaConferencia, "").Length > 0 Then
                    Call Imprimir_Gerencial_Conferencia_Comanda_Mesa(glTerminal, lcMesaConferencia, 0)
                Else
                    ExibeMensagem("Mesa inválida!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Alerta)
                End If

            Else
                If glMesaItens = -4 Then
                    If ExibeMensagem("Deseja realmente imprimir TODAS as Transferências das Mesas/Comandas Abertas?", TipoMensagemMSGBOX.SimNao, TipoMensagemIconeMSGBOX.Alerta) = True Then

                        Call Imprimir_Gerencial_Transferencias(glTerminal)

                    End If

                Else

                    AbrirTelaMesaItens(Me)

                End If
            End If

        End If

        ' Clears the selection so the button reads as unselected once the action is done.
        fToggleButtonMesas.Background = Brushes.White
        fTxtMesas = ""
        fToggleButtonMesas = Nothing

        Exit Sub

Trata_Erro:

        MsgBox("Função MesasButton_Click" & vbCrLf & _
                       "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")

    End Sub

    ''' <summary>
    ''' Closes the menu popup before the modal production window opens; the window is given no
    ''' Owner.
    ''' </summary>
    Private Sub TelaProducao_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        FechaPopup()

        Dim ObjComandas = New ProductionWindow

        ObjComandas.ShowDialog()

    End Sub

    Private Sub TelaBalcao_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        FechaPopup()

        Dim ObjTelaBalcao As New CounterWindow

        ObjTelaBalcao.ShowDialog()

    End Sub

    Private Sub TelaBalcao2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        FechaPopup()

        Dim ObjTelaBalcao As New SecondCounterScreen

        ObjTelaBalcao.ShowDialog()

    End Sub

    ''' <summary>
    ''' Shared by the menu actions and the grid's MouseDown, so clicking anywhere on GridPrincipal
    ''' dismisses the menu.
    ''' </summary>
    Private Sub FechaPopup()

        PopupMenu.IsOpen = False

    End Sub

    Private Sub GridPrincipal_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        FechaPopup()
    End Sub

    Private Sub CmdTelaEntrega_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        AbrirTeleEntrega()

    End Sub

    ''' <summary>
    ''' Also callable from outside the button handler. It stops with a message when
    ''' glCommander.Operador is 0, before any window opens.
    ''' </summary>
    Sub AbrirTeleEntrega()

        FechaPopup()

        If glCommander.Operador = 0 Then
            ExibeMensagem("Código do operador não pode ser 0!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If

        ' The full customer form is used unless glUsarTeleEntregaSimplificado is on. In the
        ' simplified path, glInformarClienteObsNoFechamento skips the dialog and confirms at once
        ' through CarregaDataHoraPadrao followed by OK.
        If Not glUsarTeleEntregaSimplificado Then
            frmClienteClasse = New FrmCliente
            frmClienteClasse.ShowDialog()
        Else
            Dim TeleEntrega = New TeleEntrega
            TeleEntrega.pbFechar = False
            If glInformarClienteObsNoFechamento Then
                TeleEntrega.CarregaDataHoraPadrao()
                TeleEntrega.OK()
            Else
                TeleEntrega.ShowDialog()
            End If
        End If

        ' After either path the view is reset with SetComanda(0, False) and refreshed; the
        ' category items are reloaded only when glMostrarEstoqueDiario is on.
        SetComanda(0, False)

        AtualizaTotal()
        AtualizaItens()
        If glMostrarEstoqueDiario Then
            CarregarItemCategoriaClick(fCategoria)
        End If
        GridPrincipal.UpdateLayout()

        HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens()

    End Sub

    ''' <summary>
    ''' Mirrors AbrirTeleEntrega, with the customer form flagged through pbVemBuscar and the
    ''' simplified VemBuscar window in place of TeleEntrega.
    ''' </summary>
    Sub AbrirVemBuscar()

        FechaPopup()

        If glCommander.Operador = 0 Then
            ExibeMensagem("Código do operador não pode ser 0!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If

        If Not glUsarTeleEntregaSimplificado Then
            frmClienteClasse = New FrmCliente With {.pbVemBuscar = True}
            frmClienteClasse.ShowDialog()
        Else
            Dim VemBuscar = New VemBuscar
            VemBuscar.pbFechar = False
            If glInformarClienteObsNoFechamento Then
                VemBuscar.CarregaDataHoraPadrao()
                VemBuscar.OK()
            Else
                VemBuscar.ShowDialog()
            End If
        End If

        SetComanda(0, False)

        AtualizaTotal()
        AtualizaItens()
        If glMostrarEstoqueDiario Then
            CarregarItemCategoriaClick(fCategoria)
        End If
        GridPrincipal.UpdateLayout()

        HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens()

    End Sub

    Private Sub CmdSair_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Encerrar()
    End Sub

    Private Sub TelaTelevisao_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        FechaPopup()

        Dim ObjTelaTelevisao As New MainWindow

        ObjTelaTelevisao.ShowDialog()

    End Sub

    Private Sub TelaPesquisar_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AbrirPesquisaProduto()
    End Sub

    ''' <summary>
    ''' Only operators who pass OperadorPodeExcluirItem see the settings window. The reloads after
    ''' it run in either case: categories, totals, the site timer, the outlined label fonts and the
    ''' current category page.
    ''' </summary>
    Private Sub MenuConfig_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim ObjConfig As New ConfiguracaoRetaguarda
        ObjConfig.Owner = Me

        If OperadorPodeExcluirItem() = True Then
            ObjConfig.ShowDialog()
        Else
            ExibeMensagem("Operador não tem Permissão para acessar as Configurações!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If

        CarregaCategorias()
        AtualizaTotal()
        AtualizaItens()

        AtivaDesativaTimerSite()

        AplicaEstiloFonteOutlined(cmdNumeroOutLine)
        AplicaEstiloFonteOutlined(lblComandaNumeroOutLine)
        AplicaEstiloFonteOutlined(lblTotalOutLine)
        AplicaEstiloFonteOutlined(lblMesaOutLine)
        AplicaEstiloFonteOutlined(lblClienteOutLine)
        AplicaEstiloFonteOutlined(lblPaginaOutLine)

        GridPrincipal.UpdateLayout()

        CarregarItemCategoriaClick(fCategoria)

    End Sub


    ''' <summary>
    ''' Bound through Handles rather than from the markup; it calls RemoveTempoTimerComandas and
    ''' then ChamaPDV with 0 and an empty string.
    ''' </summary>
    Private Sub CmdPDV_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdPDV.Click
        RemoveTempoTimerComandas()
        ChamaPDV(0, "")
    End Sub

    Private Sub TelaEntregue_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim ObjTelaEntregue As New DeliveredOrdersWindow

        ObjTelaEntregue.Owner = Me

        ObjTelaEntregue.ShowDialog()

    End Sub

    ''' <summary>
    ''' Cancels every item of a typed order number. It refuses while an order is open in this
    ''' window, that is, while pbComanda is greater than 0.
    ''' </summary>
    Private Sub CmdCancelarComanda_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Without glExigirSenha, the current operator's permission is checked up front; with it,
        ' authorization comes later from FrmSenha.
        If glExigirSenha = False Then
            If OperadorPodeExcluirItem() = False Then
                ExibeMensagem("Não permitido! " & vbCrLf & "Operador Não tem Permissão para cancelar comanda!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)
                Exit Sub
            End If
        End If

        If pbComanda > 0 Then
            ExibeMensagem("Necessário fechar comanda!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If

        Dim RsComanda As New Recordset

        Dim lcComandaCanc = ExibeMensagemInputBox("Digite o nº da Comanda a ser CANCELADA:", "")

        If lcComandaCanc = Nothing Or lcComandaCanc.Length = 0 Then Exit Sub

        ' Uses the same digit test as the table check: the input must be non-empty, and SoNumeros
        ' must keep its full length.
        If glCommander.SoNumeros(lcComandaCanc, "").Length = lcComandaCanc.Length And glCommander.SoNumeros(lcComandaCanc, "").Length > 0 Then

            If ExibeMensagem("Todos os ítens da Comanda (" & lcComandaCanc & ") serão cancelados!" & vbCrLf & vbCrLf & "Confirma?", TipoMensagemMSGBOX.SimNao, TipoMensagemIconeMSGBOX.Alerta) = True Then

                If glExigirSenha Then

                    Dim FormSenha = New FrmSenha

                    FormSenha.pbCaption = "Senha para Cancelamento da Comanda"
                    FormSenha.pbOperacao = "CANCELAR ITEM"
                    FormSenha.pbOBSLog = "Cancelamento da comanda " & lcComandaCanc

                    FormSenha.ShowDialog()

                    ' FrmSenha reports success through glOperadorValidado. The flag is reset to
                    ' False at once so the next check starts unvalidated, and a failed or
                    ' cancelled password stops before anything is printed or deleted.
                    If glOperadorValidado = True Then
                        glOperadorValidado = False
                    Else
                        Exit Sub
                    End If

                End If

                ' The cancellation print runs before any row is deleted.
                If glImprimirCancelamentos Then
                    Imprimir_Cancelamento_Setor(0, lcComandaCanc)
                End If

                ' The order's rows are read before any delete so that their Controle values can be
                ' used to remove each item's observations.
                RsComanda.OpenService("Select * from Comanda where Comanda = " & lcComandaCanc, "Comanda", "GERAL", False, True, 0)

                ' The customer link in ComandaCadastro is cleared even when the order turns out to
                ' have no items.
                ExecuteService("UPDATE ComandaCadastro SET Cliente = 0 WHERE Codigo = " & lcComandaCanc, "GERAL", Guid.NewGuid(), False, True)

                ' The history is recorded first, then each item's observations are deleted, then
                ' the order rows themselves; an empty result only shows "Comanda não possui
                ' ítens!".
                If RsComanda.EOF = False Then
                    GravaHistoricoCancelamento(lcComandaCanc, 0)
                    While RsComanda.EOF = False
                        ExecuteService("Delete from ComandaItemObservacao Where ControleComanda = " & RsComanda.Fields("Controle"), "GERAL", Guid.NewGuid(), False, True)
                        RsComanda.MoveNext()
                    End While
                    ExecuteService("Delete from Comanda Where Comanda = " & lcComandaCanc, "GERAL", Guid.NewGuid(), False, True)
                    ExibeMensagem("Comanda Cancelada!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
                    If glMostrarEstoqueDiario Then
                        CarregarItemCategoriaClick(fCategoria)
                    End If
                Else
                    ExibeMensagem("Comanda não possui ítens!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)

                End If

            End If

        Else

            ExibeMensagem("Comanda Inválida!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)

        End If

    End Sub

    Private Sub CmdBalanca_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        AbrirBalanca()

    End Sub

    ''' <summary>
    ''' glAutoPeso picks FrmAutoPeso over ScaleWindow. glErroFecharTela is checked after the window
    ''' is constructed and suppresses ShowDialog; it is reset to False at the end, so it affects
    ''' only this call.
    ''' </summary>
    Sub AbrirBalanca()

        If glAutoPeso Then
            Dim FormBalanca = New FrmAutoPeso
            If Not glErroFecharTela Then FormBalanca.ShowDialog()
        Else
            Dim ObjBalanca As New ScaleWindow

            ObjBalanca.Owner = Me

            If Not glErroFecharTela Then ObjBalanca.ShowDialog()
        End If
        AtualizaTotal()
        AtualizaItens()
        GridPrincipal.UpdateLayout()

        glErroFecharTela = False

    End Sub

    ''' <summary>
    ''' Only shows a message; reservations are not recorded by this handler.
    ''' </summary>
    Private Sub CmdReservas_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ExibeMensagem("Utilize o cadastro de reservas no Sistema Dranolix Principal", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)

    End Sub

    Sub AbrirMesaReserva()

        FechaPopup()

        Dim ObjReservaMesa As New Reservar

        ObjReservaMesa.ShowDialog()

    End Sub

    Private Sub VemBuscarRetirar_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        AbrirVemBuscar()

    End Sub

    ''' <summary>
    ''' The hover handlers paint the element glFontFillColor on enter. This menu-item pair always
    ''' restores white on leave, while the list leave handlers keep the selected entry lit.
    ''' </summary>
    Public Sub MudaCorBackgroundItemMenuOnEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tb = CType(sender, Primitives.ToggleButton)

        tb.Background = glFontFillColor

    End Sub

    Public Sub MudaCorBackgroundItemMenuOnLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tb = CType(sender, Primitives.ToggleButton)

        tb.Background = Brushes.White

    End Sub

    Public Sub MudaCorBackgroundListBoxItemOnEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

            Dim tb = CType(sender, System.Windows.Controls.Border)

            tb.Background = glFontFillColor

    End Sub

    Public Sub MudaCorBackgroundListBoxItemItemComandaOnEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tb = CType(sender, System.Windows.Controls.Border)

        tb.Background = glFontFillColor

    End Sub

    ''' <summary>
    ''' Keeps a category border highlighted when a category is selected (fToggleButton is set) and
    ''' its txtCategoria text equals fTxtCategoria.Text; otherwise it repaints the border white.
    ''' </summary>
    Public Sub MudaCorBackgroundListBoxItemOnLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tb = CType(sender, System.Windows.Controls.Border)

        Dim lblcategoria = CType(tb.FindName("txtCategoria"), System.Windows.Controls.TextBlock)

        lblcategoria = TryCast(tb.FindName("txtCategoria"), System.Windows.Controls.TextBlock)

        ' A border without a txtCategoria TextBlock gets an empty new TextBlock so the comparison
        ' below has a Text to read.
        If lblcategoria Is Nothing Then
            lblcategoria = New System.Windows.Controls.TextBlock
        End If


        If fToggleButton Is Nothing Then

            tb.Background = Brushes.White

        Else

            ' Errors raised during the comparison are ignored, and normal error handling is
            ' restored right after it.
            On Error Resume Next
            If fTxtCategoria.Text <> IIf(IsNothing(lblcategoria.Text), "", lblcategoria.Text) Then

                tb.Background = Brushes.White

            End If

            On Error GoTo 0
        End If

    End Sub

    ''' <summary>
    ''' Does nothing while the additions dialog is open, so the item selected in
    ''' ItensAdicionais_Click stays highlighted.
    ''' </summary>
    Public Sub MudaCorBackgroundListBoxItemItemComandaOnLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        If Not fTelaAdicionaisAberta Then

            Dim tb = CType(sender, System.Windows.Controls.Border)

            Dim runQtd = CType(tb.FindName("runQuantidade"), System.Windows.Documents.Run)
            Dim runNome = CType(tb.FindName("runNome"), System.Windows.Documents.Run)
            Dim lblItemComanda = runQtd.Text & " x " & runNome.Text

            If fToggleButtonItemComanda Is Nothing Then

                tb.Background = Brushes.White

            Else

                On Error Resume Next

                If fTxtItemComanda <> lblItemComanda Then
                    tb.Background = Brushes.White
                End If

                On Error GoTo 0
            End If

        End If

    End Sub


    ''' <summary>
    ''' Rebuilds header plus number exactly as MesasButton_Click stored it in fTxtMesas, and
    ''' repaints the border white only when nothing is selected or the two texts differ.
    ''' </summary>
    Public Sub MudaCorBackgroundListBoxItemMesasOnLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tb = CType(sender, System.Windows.Controls.Border)

        Dim txtCabecalhoMesa = CType(tb.FindName("txtCabecalhoMesa"), System.Windows.Controls.TextBlock)
        Dim txtMesa = CType(tb.FindName("txtMesa"), System.Windows.Controls.TextBlock)

        Dim NumeroMesa = txtCabecalhoMesa.Text & txtMesa.Text

        If fToggleButtonMesas Is Nothing Then

            tb.Background = Brushes.White

        Else

            On Error Resume Next
            If fTxtMesas <> NumeroMesa Then

                tb.Background = Brushes.White

            End If

            On Error GoTo 0
        End If

    End Sub

    ''' <summary>
    ''' Walks the visual tree depth first. When a Button is found, its named Border is painted
    ''' glFontFillColor and the loop at that level stops, so later siblings there are not visited
    ''' and the Button's own children are not searched.
    ''' </summary>
    Private Sub SearchVisualTree(ByVal targetElement As DependencyObject, ByVal byBorderName As String)

        Dim count = VisualTreeHelper.GetChildrenCount(targetElement)

        ' A leaf element ends the recursion.
        If count = 0 Then Exit Sub

        For i As Integer = 0 To count - 1

            Dim targetVisual = VisualTreeHelper.GetChild(targetElement, i)

            If TypeOf targetVisual Is Button Then

                Dim targetButton = CType(targetVisual, Button)

                Dim targetBorder = targetButton.FindName(byBorderName)

                ' FindName returns Object, so Background is resolved late-bound at run time.
                targetBorder.Background = glFontFillColor

                Exit For

            End If

            SearchVisualTree(targetVisual, byBorderName)

        Next

    End Sub

    ''' <summary>
    ''' Returns the Controle of the first item row whose CorBordaFaltaSabor is "#FF0000", or 0 when
    ''' no row matches or the list is empty, and highlights that item's border.
    ''' </summary>
    Public Function VerificaProdutoSaborIncompleto() As Double

        Dim i As Integer = 0
        Dim PrdSelecionado As Double = 0
        Dim PrdSaborIncompleto As Boolean
        Dim ProdutoSabor As Double
        Dim Item As Double

        If ListBoxComandaItens.Items.Count > 0 Then

            ' i counts DataView rows in step with ListBoxComandaItens.Items, so GetItemAt(i)
            ' relies on both listing the rows in the same order.
            For Each row In CType(ListBoxComandaItens.ItemsSource, System.Data.DataView)

                If row("CorBordaFaltaSabor") = "#FF0000" Then

                    PrdSelecionado = row("Controle")

                    Dim loItem As DataRowView = ListBoxComandaItens.Items.GetItemAt(i)

                    ' ContainerFromItem returns Nothing for items whose container has not been
                    ' generated; such an item is not highlighted.
                    Dim ctnr As ListBoxItem = CType(ListBoxComandaItens.ItemContainerGenerator.ContainerFromItem(loItem), ListBoxItem)

                    If ctnr IsNot Nothing Then SearchVisualTree(ctnr, "bckBtnItemComanda")

                    PrdSaborIncompleto = True
                    ProdutoSabor = row("Produto")
                    Item = row("Controle")
                    ' Only the first marked row is handled.
                    Exit For
                End If
                i += 1
            Next

        End If

        Return PrdSelecionado

    End Function

    Private Sub CmdMenu_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        RemoveTempoTimerComandas()

    End Sub

    Private Sub CmdInternet_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)


        AbrirPedidosSiteAguardandoAprovacao()

    End Sub

    ''' <summary>
    ''' Clamped to fPaginas. For example, with 3 pages, Next on page 3 gives 4, which is set back to
    ''' 3, so page 3 is reloaded.
    ''' </summary>
    Private Sub BtNext_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        fPaginaAtual += 1

        If fPaginaAtual > fPaginas Then
            fPaginaAtual = fPaginas
        End If

        CarregaItensCategoria(fCategoria, True, fPaginaAtual, fPaginas)

    End Sub


    ''' <summary>
    ''' Jumps straight to the last page and reloads through the same CarregaItensCategoria call as
    ''' the other page buttons.
    ''' </summary>
    Private Sub BtLast_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        fPaginaAtual = fPaginas

        CarregaItensCategoria(fCategoria, True, fPaginaAtual, fPaginas)

    End Sub

    ''' <summary>
    ''' Clamped at 1, so Previous on page 1 gives 0, which is set back to 1, and page 1 is reloaded.
    ''' </summary>
    Private Sub BtPrevious_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        fPaginaAtual -= 1

        If fPaginaAtual < 1 Then
            fPaginaAtual = 1
        End If

        CarregaItensCategoria(fCategoria, True, fPaginaAtual, fPaginas)

    End Sub

    Private Sub BtFirst_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        fPaginaAtual = 1

        CarregaItensCategoria(fCategoria, True, fPaginaAtual, fPaginas)

    End Sub

End Class
