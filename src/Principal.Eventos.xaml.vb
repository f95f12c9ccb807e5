' Event handlers and helpers of the main window's partial class. They cover starting and closing a
' comanda, the tables (mesas) view with its countdown and auto-refresh timers, and category and
' item buttons. They also load the outlined font style from saved settings, read a barcode reader,
' map keyboard shortcuts, bulk-print closed comandas and build the list of table tiles from SQL.
' The handlers share window fields: pbComanda for the current comanda, fTempoTimerAtual and
' fTempoTimerComandas for the countdown, fToggleButton for the highlighted category, and
' fCategoria for the last category clicked. Most push buttons call RemoveTempoTimerComandas first,
' so the tables view stops refreshing once the user leaves it.
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Runtime.CompilerServices
Imports Toast.Toast
Imports System.Threading
Imports CentralCompumate.Net

Partial Public Class PrincipalWindow
    Inherits System.Windows.Window

#Region "Cabeçalho"

    ''' <summary>
    ''' Only a nonzero pbComanda that still has an open row (Encerrada = 0) triggers the question.
    ''' Answering Yes closes it, and the number screen is still shown if byExibir is True. Answering
    ''' No keeps the comanda active. In every other case the screen is shown only when byExibir is
    ''' True.
    ''' </summary>
    Public Sub VerificaExibeTelaNumeroComanda(Optional byExibir As Boolean = True)

        Dim rstComanda As New Recordset

        If pbComanda > 0 Then

            OpenService(rstComanda, "Select * from Comanda where Encerrada = 0 And Comanda = " & pbComanda, "Comanda", "GERAL", False, True, 0)

            If Not rstComanda.EOF Then
                If ExibeMensagem("Comanda atual (" & pbComanda & ") não foi encerrada!" & Microsoft.VisualBasic.vbCrLf & "Deseja Encerrá-la agora?",
                                 DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

                    FecharComanda()

                Else
                    ' Declining keeps the current comanda in use, so the number screen is
                    ' suppressed even if the caller asked for it, and its item list and total are
                    ' redrawn instead.
                    byExibir = False
                    AtualizaItens()
                    AtualizaTotal()
                End If
            End If

        End If

        If byExibir Then
            ExibeTelaNumeroComanda()
        End If

    End Sub

    Private Sub CmdIniciar_Click(sender As Object, e As RoutedEventArgs) Handles cmdIniciar.Click

        RemoveTempoTimerComandas()

        VerificaExibeTelaNumeroComanda()

    End Sub

    ''' <summary>
    ''' Clears the category highlight, stops both timers that drive the tables view and blanks the
    ''' countdown label. Pressing Iniciar, Itens, Fechar or a category calls this so the table list
    ''' stops auto-refreshing over the new screen.
    ''' </summary>
    Sub RemoveTempoTimerComandas()

        RemoveFundoSelecionadoBorder()

        Timer1Segundo.Stop()

        TimerRefreshTimeMESAS.Stop()

        lblTimer.Text = ""

    End Sub

#Region "Push"

    Private Sub CmdItens_Click(sender As Object, e As RoutedEventArgs) Handles cmdItens.Click

        RemoveTempoTimerComandas()

        ExibeTelaItens()

        ' With glMostrarEstoqueDiario set, the items of the last clicked category (fCategoria) are
        ' reloaded after the items screen is shown.
        If glMostrarEstoqueDiario Then
            CarregarItemCategoriaClick(fCategoria)

        End If

    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click

        RemoveTempoTimerComandas()

        BotaoFechar()


    End Sub

    ''' <summary>
    ''' Shared by the Fechar button and the F shortcut. Button colours are reset only after
    ''' FecharComanda returns.
    ''' </summary>
    Public Sub BotaoFechar()

        If glUtilizarLayoutSabor Then
        End If


        FecharComanda()

        HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens()

        If glMostrarEstoqueDiario Then
            CarregarItemCategoriaClick(fCategoria)

        End If


    End Sub

#End Region


#End Region

#Region "Menu"

    Private Sub CmdMesas_Click(sender As Object, e As RoutedEventArgs) Handles cmdMesas.Click

        ' A comanda in progress must be closed before the tables view opens. Declining exits, and
        ' the view and timers are left as they were.
        If pbComanda > 0 Then
            If ExibeMensagem("Comanda atual (" & pbComanda & ") não foi encerrada!" & Microsoft.VisualBasic.vbCrLf & "Deseja Encerrá-la agora?",
                                 DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

                FecharComanda()

            Else
                Exit Sub
            End If
        End If

        ' The countdown length is reset from the global setting here. Mesas_Click reads the field
        ' fTempoTimerComandas, not the global, for its timer intervals.
        fTempoTimerComandas = glTempoTimerComandas
        Mesas_Click()

    End Sub

    ''' <summary>
    ''' Both timers are stopped first because this method is re-entered from
    ''' TimerRefreshTimeMESASTick. Each refresh therefore restarts them from zero instead of leaving
    ''' an old schedule running.
    ''' </summary>
    Sub Mesas_Click()

        RemoveFundoSelecionadoBorder()

        TimerRefreshTimeMESAS.Stop()

        Timer1Segundo.Stop()

        CarregaMesas()

        If glTempoTimerComandas > 0 Then

            ' When refreshing is paused the tiles are still loaded but no timer is started. The
            ' final highlight reset is skipped, but RemoveFundoSelecionadoBorder above has already
            ' done the same thing.
            If glPARARTempoTimerComandas Then
                Exit Sub
            End If

            ' Example: with fTempoTimerComandas = 30, the label counts 30, 29 … 1 once per second,
            ' and the 30-second refresh tick reloads the tiles and starts the cycle again.
            fTempoTimerAtual = fTempoTimerComandas

            'Descrementar 1 sec

            Timer1Segundo.Interval = New TimeSpan(0, 0, 1)
            Timer1Segundo.Start()

            ' The setting is read as whole seconds, so a value of 30 means a refresh every 30
            ' seconds.
            TimerRefreshTimeMESAS.Interval = New TimeSpan(0, 0, fTempoTimerComandas)
            TimerRefreshTimeMESAS.Start()

        End If

        If fToggleButton IsNot Nothing Then
            fToggleButton.Background = Brushes.White
        End If


    End Sub

    Private Sub TimerRefreshTimeMESASTick(sender As Object, e As EventArgs) Handles TimerRefreshTimeMESAS.Tick

        On Error Resume Next

        ' The refresh and the last one-second tick fall due together. If the refresh runs first,
        ' Mesas_Click stops the one-second timer, so the final "1" is written here to keep it from
        ' being skipped.
        If fTempoTimerAtual = 1 Then
            lblTimer.Text = "1"
        End If

        'Atenção!!! (deve ficar após, pois quando dá refresh o timer é zerado
        Mesas_Click()

        On Error GoTo Trata_Erro

        Exit Sub

Trata_Erro:
        MsgBox("Função TimerRefreshTimeMESAS" & Microsoft.VisualBasic.vbCrLf &
               "Erro: " & Err.Number & Microsoft.VisualBasic.vbCrLf &
               Err.Description, vbCritical + vbOKOnly, "Erro")

    End Sub

    ''' <summary>
    ''' Tick handler that runs the automatic acceptance of site orders. Errors raised inside
    ''' AceitarPedidoAutomatico are skipped by On Error Resume Next.
    ''' </summary>
    Private Sub TimerRefreshTimeImprimirSiteAutomaticoTick(sender As Object, e As EventArgs) Handles TimerRefreshTimeImprimirSiteAutomatico.Tick

        On Error Resume Next

        AceitarPedidoAutomatico()

        On Error GoTo Trata_Erro

        Exit Sub

Trata_Erro:
        MsgBox("Função TimerRefreshTimeImprimirSiteAutomatico" & Microsoft.VisualBasic.vbCrLf &
               "Erro: " & Err.Number & Microsoft.VisualBasic.vbCrLf &
               Err.Description, vbCritical + vbOKOnly, "Erro")


    End Sub


    ''' <summary>
    ''' Shows the current value and then decrements it. Reaching 0 wraps back to
    ''' fTempoTimerComandas, keeping the countdown in step with the refresh timer. Example with 3:
    ''' the ticks show 3, 2, 1, then the value is reset to 3.
    ''' </summary>
    Private Sub Timer1SegundoTick(sender As Object, e As EventArgs) Handles Timer1Segundo.Tick
        On Error Resume Next

        Dim byValor As Int32

        byValor = fTempoTimerAtual

        lblTimer.Text = byValor

        ' A value of 0 on entry is shown as a blank label rather than "0".
        If byValor = 0 Then
            lblTimer.Text = ""
        End If

        fTempoTimerAtual -= 1

        If fTempoTimerAtual = 0 Then
            fTempoTimerAtual = fTempoTimerComandas
        End If

        On Error GoTo Trata_Erro

        Exit Sub

Trata_Erro:
        MsgBox("Função Timer1SegundoTick" & Microsoft.VisualBasic.vbCrLf &
               "Erro: " & Err.Number & Microsoft.VisualBasic.vbCrLf &
               Err.Description, vbCritical + vbOKOnly, "Erro")


    End Sub

    ''' <summary>
    ''' Resets every category container in ListBox1 to a transparent background, looking up each one
    ''' through its item with ContainerFromItem.
    ''' </summary>
    Sub DesmarcarCategoriaSelecionada()

        For nX As Int32 = 0 To ListBox1.Items.Count - 1
            Dim lbItem As ListBoxItem = DirectCast(ListBox1.ItemContainerGenerator.ContainerFromItem(ListBox1.Items(nX)), ListBoxItem)
            lbItem.Background = Brushes.Transparent
        Next


    End Sub

#End Region

#Region "Menu Central"

    ''' <summary>
    ''' Runs VerificaImprimir once when the window has loaded.
    ''' </summary>
    Private Sub Principal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        VerificaImprimir()

    End Sub

#Region "Push"

    ''' <summary>
    ''' Loads the category read from the late-bound "codigo" field of the button's DataContext.
    ''' Unlike MenuCategoriaButton_Click, it neither stores fCategoria nor changes the highlight or
    ''' timers.
    ''' </summary>
    Private Sub Button_Click_Categoria(sender As Object, e As RoutedEventArgs)

        Dim codCategoria As Double = sender.datacontext("codigo")
        CarregaItensCategoria(codCategoria, False, 1, 1)

    End Sub

    Private Sub MenuCategoriaButton_Click(sender As Object, e As RoutedEventArgs)

        ' Declare local variables.
        ' Retrieve the underlying data item. In this case, the item is 
        ' a DataRowView object.
        Dim cat As DataRowView = CType(sender.DataContext, DataRowView)

        ' This runs before fToggleButton is reassigned, so the previously highlighted category is
        ' turned white and only the newly clicked one stays coloured.
        RemoveTempoTimerComandas()

        _selectedListBoxItem = ListBox1.ItemContainerGenerator.ContainerFromItem(cat)

        ' Stored so that the Itens and Fechar paths can later reload this same category.
        fCategoria = sender.datacontext("codigo")
        CarregarItemCategoriaClick(fCategoria)


        Dim itemButton As Button = DirectCast(sender, Button)
        ' The highlight element "bckBtnCategoria" is looked up by name from the clicked button and
        ' kept for later resets.
        fToggleButton = itemButton.FindName("bckBtnCategoria")

        fToggleButton.Background = glFontFillColor


        'Ajustes Destaques em itens---------------------------------------------------

        fTxtCategoria = fToggleButton.FindName("txtCategoria")

        ' Selecting a category drops any remembered table selection.
        fToggleButtonMesas = Nothing
        fTxtMesas = ""

    End Sub

    ''' <summary>
    ''' Does nothing until a category has been highlighted at least once.
    ''' </summary>
    Sub RemoveFundoSelecionadoBorder()

        If fToggleButton IsNot Nothing Then
            fToggleButton.Background = Brushes.White
        End If

    End Sub

    ''' <summary>
    ''' Focus is placed on txtFocus both before and after the reload. Errors are ignored, and On
    ''' Error GoTo 0 restores normal error behaviour afterwards.
    ''' </summary>
    Sub CarregarItemCategoriaClick(byCategoria As Double)

        On Error Resume Next

        txtFocus.Focus()

        CarregaItensCategoria(byCategoria, False, 1, 1)

        txtFocus.Focus()

        On Error GoTo 0

    End Sub


    Private Sub ItensCategoriaButton_Click(sender As Object, e As RoutedEventArgs)

        ' The clicked button itself is passed to GravaItem.
        GravaItem(sender)

    End Sub

#End Region

#End Region

#Region "Fontes Outlined (com tracejado)"

    ''' <summary>
    ''' Reads three values from the application's settings, keyed by the process name under section
    ''' "Configurações". A missing or invalid colour string makes ColorConverter raise an error, and
    ''' the code falls back to Black.
    ''' </summary>
    Sub CarregaEstilosFontesOutlined()

        Dim CorPreenchimento As Color = New Color()
        Dim CorTracejado As Color = New Color()
        Dim sValor As String

        On Error Resume Next

        CorPreenchimento = ColorConverter.ConvertFromString(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "Terminal-OutlinedFillColor", ""))

        If Err.Number > 0 Then
            CorPreenchimento = ColorConverter.ConvertFromString("Black")
        End If

        On Error GoTo Trata_Erro

        On Error Resume Next

        CorTracejado = ColorConverter.ConvertFromString(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "Terminal-OutlinedStrokeColor", ""))

        If Err.Number > 0 Then
            CorTracejado = ColorConverter.ConvertFromString("Black")
        End If

        On Error GoTo Trata_Erro

        ' An empty width gives a stroke of 0. A non-numeric value makes CDbl, which uses the
        ' current culture's decimal separator, jump to Trata_Erro before either brush is assigned.
        sValor = GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "Terminal-OutlinedStrokeWidth", "")

        If sValor <> "" Then
            glFontStrokeThikness = CDbl(sValor)
        Else
            glFontStrokeThikness = 0
        End If

        glFontFillColor = New SolidColorBrush(CorPreenchimento)
        glFontStrokeColor = New SolidColorBrush(CorTracejado)

        Exit Sub

Trata_Erro:
        MsgBox("Função CarregaEstilosFontesOutlined" & Microsoft.VisualBasic.vbCrLf &
               "Erro: " & Err.Number & Microsoft.VisualBasic.vbCrLf &
               Err.Description, vbCritical + vbOKOnly, "Erro")


    End Sub


    ''' <summary>
    ''' Late-bound assignment of Fill, Stroke and StrokeThickness to any passed object. An object
    ''' lacking one of these properties is skipped silently. It relies on
    ''' CarregaEstilosFontesOutlined having set the three global values first.
    ''' </summary>
    Sub AplicaEstiloFonteOutlined(byObject As Object)

        On Error Resume Next

        byObject.Fill = glFontFillColor
        byObject.Stroke = glFontStrokeColor
        byObject.StrokeThickness = glFontStrokeThikness

        On Error GoTo Trata_Erro

        Exit Sub

Trata_Erro:
        MsgBox("Função AplicaEstiloFonteOutlined" & Microsoft.VisualBasic.vbCrLf &
               "Erro: " & Err.Number & Microsoft.VisualBasic.vbCrLf &
               Err.Description, vbCritical + vbOKOnly, "Erro")

    End Sub


#End Region

#Region "Leitor"

    Private Sub LblBarra_Click(sender As Object, e As RoutedEventArgs) Handles lblBarra.Click

        txtProdutoBarra.Focus()

    End Sub

    Private Sub TxtProdutoBarra_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtProdutoBarra.GotFocus

        ' The label's image toggles between entries 35 and 36 of pbVetImagensTelaPrincipal to show
        ' whether the reader box has focus.
        lblBarra.Background = pbVetImagensTelaPrincipal(35)

    End Sub

    Private Sub TxtProdutoBarra_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtProdutoBarra.KeyDown

        If e.Key = Key.Enter Then

            ' Enter sends the text typed or scanned so far to GravaItemLeitor. Escape discards it
            ' and keeps the box focused.
            GravaItemLeitor(txtProdutoBarra)

        End If

        If e.Key = System.Windows.Input.Key.Escape Then

            txtProdutoBarra.Text = ""
            txtProdutoBarra.Focus()

        End If

    End Sub

    Private Sub TxtProdutoBarra_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtProdutoBarra.TextChanged
        ' Mirrors the reader text into the visible textoBarra label as it is typed.
        textoBarra.Text = txtProdutoBarra.Text
    End Sub


    Private Sub TxtProdutoBarra_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtProdutoBarra.LostFocus

        lblBarra.Background = pbVetImagensTelaPrincipal(36)
        ' Leaving the box also throws away any partial code, so only input entered while it is
        ' focused can be recorded.
        txtProdutoBarra.Text = ""

    End Sub

#End Region

    ''' <summary>
    ''' Single-key shortcuts for the main window. Escape and S both lead to the exit confirmation, A
    ''' runs the same check as Iniciar, and F runs the same close as Fechar.
    ''' </summary>
    Private Sub Principal_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        'Encerrar
        If e.Key = Key.Escape Then
            Encerrar()

        ElseIf e.Key = Key.P Then
            AbrirPesquisaProduto()
        ElseIf e.Key = Key.T Then
            AbrirTeleEntrega()
        ElseIf e.Key = Key.S Then
            Encerrar()
        ElseIf e.Key = Key.B Then
            AbrirBalanca()

        ElseIf e.Key = Key.R Then
            AbrirMesaReserva()
        ElseIf e.Key = Key.V Then
            AbrirVemBuscar()

        ElseIf e.Key = Key.M Then
            AbrirFecharMenu()

        ElseIf e.Key = Key.A Then
            VerificaExibeTelaNumeroComanda()

        ElseIf e.Key = Key.F Then
            BotaoFechar()

        ElseIf e.Key = Key.W Then
            AbrirPedidosSiteAguardandoAprovacao()

        ElseIf e.Key = Key.I Then
            ImprimirTodosItensNaoImpressosDeComandasEncerradas()

        End If

    End Sub


#Region "Imprimir todos Itens"

    ''' <summary>
    ''' Loops over each distinct closed comanda whose Status is 0. Only those linked to a
    ''' tele-entrega or vem-buscar row are sent to the conferência print.
    ''' </summary>
    Private Sub ImprimirTodosItensNaoImpressosDeComandasEncerradas_CONTINUAR()

        Dim rstComanda As New Recordset

        '----------------------------
        'Somente as comandas encerradas
        glSQL2 = "Select distinct Comanda, Isnull(ComandaTeleEntrega, 0) as ComandaTeleEntrega, ISNULL(ComandaVemBuscar, 0) as ComandaVemBuscar "
        glSQL2 += "From Comanda "
        glSQL2 += "Left Join ComandaTeleEntrega on ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda "
        glSQL2 += "Left Join ComandaVemBuscar on ComandaVemBuscar.ComandaVemBuscar = Comanda.Comanda "
        glSQL2 += "where Status = 0 AND Encerrada = 1 "
        glSQL2 += "Order by Comanda "
        OpenService(rstComanda, glSQL2, "Comanda", "GERAL", False, True, 0)
        Do While Not rstComanda.EOF

            ' ISNULL(…, 0) in the query turns a missing link into 0, so comandas with neither link
            ' fail this test. VB's Or evaluates both sides.
            If rstComanda("ComandaTeleEntrega") > 0 Or rstComanda("ComandaVemBuscar") > 0 Then
                Imprimir_Conferencia_Comanda_TeleEntrega_VemBuscar(rstComanda("ComandaTeleEntrega"), rstComanda("ComandaVemBuscar"), False, 0)
            End If

            rstComanda.MoveNext()
        Loop
        '----------------------------

    End Sub


    ''' <summary>
    ''' Comandas counts distinct comanda numbers and Itens counts rows with the same filter. For
    ''' example, 3 rows spread over 2 comandas give "2 Comanda(s) - 3 Itens". Printing only starts
    ''' after both confirmations are answered Yes.
    ''' </summary>
    Private Sub ImprimirTodosItensNaoImpressosDeComandasEncerradas()

        Dim rstItens As New Recordset

        glSQL1 = "SELECT "
        glSQL1 += "(Select Count(Distinct Comanda) From Comanda where Status = 0 AND Encerrada = 1) AS Comandas, "
        glSQL1 += "(Select Count(0) From Comanda where Status = 0 AND Encerrada = 1) as Itens "
        OpenService(rstItens, glSQL1, "Comanda", "GERAL", False, True, 0)

        If Not rstItens.EOF Then

            If rstItens("Comandas") > 0 Then

                If ExibeMensagem(rstItens("Comandas") & " Comanda(s) - " & rstItens("Itens") & " Itens" & Microsoft.VisualBasic.vbCrLf &
                                 "Deseja imprimir todas elas?",
                                 DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

                    If ExibeMensagem("ATENÇÃO: o Status passará para 'Já Impresso'. Continuar?",
                             DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

                        ImprimirTodosItensNaoImpressosDeComandasEncerradas_CONTINUAR()

                    End If

                End If

            End If

        End If

    End Sub

#End Region

#Region "Ver Pedidos de Site aguardando Aprovação"

    Sub AbrirPedidosSiteAguardandoAprovacao()

        ' The Site mode is set before the call that opens the shared table-items window.
        glMesaItens = Enums.TipoMesa.Site 'Pedidos do Site aguardando aprovação
        AbrirTelaMesaItens(Me)

    End Sub

#End Region

    Public Sub AbrirFecharMenu()
        If PopupMenu.IsOpen Then
            PopupMenu.IsOpen = False
        Else
            PopupMenu.IsOpen = True

        End If
    End Sub


#Region "Pesquisa forçada a abrir teclado na tela"

    ''' <summary>
    ''' Requires either a comanda or a tele-entrega comanda to be open. Each call creates a new
    ''' search window and blocks in ShowDialog until it closes.
    ''' </summary>
    Sub AbrirPesquisaProduto()

        If pbComanda > 0 Or pbComandaTeleEntrega > 0 Then

            frmVendaPesquisaClasse = New FrmVendaPesquisa()
            frmVendaPesquisaClasse.ShowDialog()

        Else
            ExibeMensagem("Nenhuma comanda aberta!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
        End If

    End Sub

#End Region

    Private Sub Encerrar()

        If ExibeMensagem("Deseja encerrar a aplicação?",
                            DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

            ' Determine how to shutdown the app.

            Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown

            ' Runs only after the user confirms the exit.
            Application.Current.Shutdown()


        End If

    End Sub

#Region "Carregar Mesas"

    ''' <summary>
    ''' Builds one tile per open group. Repeated rows of the same comanda collapse through Distinct.
    ''' The CASE expressions derive each tile's label, colour, header, header visibility, font size
    ''' and a group letter: A for delivery, B for pickup, C for a site order awaiting approval
    ''' (Origem 1, StatusPedido 0), D for no table (Mesa 0) and E for a numbered table.
    ''' </summary>
    Sub CarregaMesas()
        Dim Rst As New Recordset
        Dim rstMESAS As New Recordset
        ' Sentinel value given as ComandaMesa to the report tiles so that they sort after every
        ' real table.
        Dim nTop As Double = 9999999999

        dpPaginacao.Visibility = Windows.Visibility.Collapsed

        ' Pagination is hidden and the shared list is switched to the "Mesas" tile style.
        ListBoxItens.Style = Me.Resources("Mesas")

        glSQL1 = "Select Distinct "
        ' Example: an open comanda with no delivery or pickup row and Mesa 5 yields Mesa '5',
        ' CorFundo '#ffffff', CabecalhoMesa 'Mesa', VerCabecalhoMesa 'Visible', FontSize 30 and
        ' OrdemMesa 'E'.
        glSQL1 += "(case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then 'Comandas Sem Mesa' else convert(nvarchar, Mesa) end else 'Vem Buscar' end) else (Case when ComandaTeleEntrega.Origem = 1 and ComandaTeleEntrega.StatusPedido = 0 then 'Site' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') THEN 'Tele Entrega' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') THEN 'Vem Buscar' ELSE 'Tele Entrega' end) end) as Mesa, "
        glSQL1 += "(case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then '#cecece' else '#ffffff' end else '#f7f7b2' end) else (Case when ComandaTeleEntrega.Origem = 1 and ComandaTeleEntrega.StatusPedido = 0 then '#CCFFFF' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') THEN '#ffcccc' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') THEN '#f7f7b2' else '#ffcccc' end) end) as CorFundo, "
        glSQL1 += "case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then '' else 'Mesa' end else '' end) else (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then '' else 'Mesa' end else '' end) end as CabecalhoMesa, "
        ' For a site order awaiting approval with Mesa 0 the header is 'Hidden' rather than
        ' 'Collapsed', which keeps its layout space in the tile.
        glSQL1 += "case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then 'Collapsed' else 'Visible' end else 'Collapsed' end) else (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then CASE WHEN ISNULL(ComandaTeleEntrega.Origem, 0) = 1 AND ISNULL(ComandaTeleEntrega.StatusPedido, 0) = 0 THEN 'Hidden' ELSE 'Collapsed' END else 'Mesa' end else 'Collapsed' end) end as VerCabecalhoMesa, "
        glSQL1 += "case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then 27 else 30 end else 27 end) else (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then 27 else 30 end else 27 end) end as FontSize, "
        glSQL1 += "(case isnull(ComandaTeleEntrega.ComandaTeleEntrega,'') when '' then (case isnull(ComandaVemBuscar.ComandaVemBuscar,'') when '' then case convert(nvarchar(10), Mesa) when 0 then 'D' else 'E' end else 'B' end) else (Case when ComandaTeleEntrega.Origem = 1 and ComandaTeleEntrega.StatusPedido = 0 then 'C' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') THEN 'A' WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') THEN 'B' else 'A' end) end) as OrdemMesa, "

        glSQL1 += "Comanda.Mesa AS ComandaMesa "
        glSQL1 += "From Comanda "
        glSQL1 += "Left Join ComandaTeleEntrega on ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda "
        glSQL1 += "Left Join ComandaVemBuscar on ComandaVemBuscar.ComandaVemBuscar = Comanda.Comanda "
        glSQL1 += "Where Comanda.Encerrada = 0 "
        ' The SQL order groups tiles by their letter first, then by table number inside each
        ' group.
        glSQL1 += "Order by OrdemMesa, ComandaMesa "

        OpenService(Rst, glSQL1, "Comanda", "GERAL", False, True, 0)

        MostraOcultaTituloMesas(False)

        ' With no open comanda the report tiles are not added and the list is bound to the empty
        ' result.
        If Rst.EOF Then

            MSGToast(myToast, "Nenhuma comanda aberta!", ToastDuration.Short, 36, 500, New Thickness(0, 0, 0, 10), 0)

        Else

            ' Three fixed report tiles with group 'Z' and header 'Relatório'. The vbCrLf inside
            ' the literal splits "Mesas Abertas" over two lines. No VerCabecalhoMesa column is
            ' selected, so ImportRow leaves that column empty for these rows.
            glSQL3 = "select 'Transferências entre Mesas' as Mesa, 'Z' as OrdemMesa, '#99cc99' as CorFundo, 'Relatório' as CabecalhoMesa, 20 as FontSize, " & nTop & " as ComandaMesa " &
                     "Union all " &
                     "select 'Conferência de Mesa' as Mesa, 'Z' as OrdemMesa, '#99cc99' as CorFundo, 'Relatório' as CabecalhoMesa, 20 as FontSize, " & nTop & " as ComandaMesa " &
                     "Union all " &
                     "select 'Mesas" & vbCrLf & "Abertas' as Mesa, 'Z' as OrdemMesa, '#99cc99' as CorFundo, 'Relatório' as CabecalhoMesa, 20 as FontSize, " & nTop & " as ComandaMesa"

            OpenService(rstMESAS, glSQL3, "Comanda", "GERAL", False, True, 0)
            If Not rstMESAS.EOF Then

                For Each row As DataRow In rstMESAS.DataTable.Rows
                    Rst.DataTable.ImportRow(row)
                Next

                ' After the merge the rows are re-sorted with ComandaMesa as the first key, then
                ' OrdemMesa, then Mesa. ToTable copies that order into a new table, which places
                ' the three report tiles last, ordered by their label.
                Rst.DataTable.DefaultView.Sort = "ComandaMesa, OrdemMesa, Mesa"
                Rst.DataTable = Rst.DataTable.DefaultView.ToTable

            End If

            ' The tables title is shown only when at least one comanda is open.
            MostraOcultaTituloMesas(True)

        End If

        ' The list is bound to the view of the final table.
        ListBoxItens.ItemsSource = Rst.DataTable.DefaultView

    End Sub

#End Region


    End Class
