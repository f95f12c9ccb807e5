' Drives the main touch-screen order window: the constructor loads skin icons, button backgrounds
' and outlined fonts, fills the category list, resets the keypad, sizes the window to the
' configured screen and starts or stops the automatic site-printing timer. Double-clicking a
' category calls CarregaItensCategoria, which builds a paged product query and binds the page to
' ListBoxItens; double-clicking a product hands the control to GravaItem. The keypad builds
' fNumero digit by digit. SetComanda, SetaComandaAbrir and the dialogs read the shared globals
' pbComanda, pbMesa and the delivery fields and show them in the header labels and button colours.
' CarregaEstiloListBoxItens must run before paging, because it sets fRegistrosPorPagina;
' CarregaItensCategoria calls it itself.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Windows.Threading
Imports System.Drawing
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input

Partial Public Class PrincipalWindow
    Inherits Window

#Region "DEFINES"
    ''' <summary>
    ''' Dispatcher timers raise Tick on the UI thread, so their handlers can touch controls
    ''' directly; of the three, only the site-printing timer is configured in this code, by
    ''' AtivaDesativaTimerSite.
    ''' </summary>
    Dim WithEvents Timer1Segundo As DispatcherTimer = New DispatcherTimer
    Dim WithEvents TimerRefreshTimeMESAS As DispatcherTimer = New DispatcherTimer
    Dim WithEvents TimerRefreshTimeImprimirSiteAutomatico As DispatcherTimer = New DispatcherTimer
    Dim fComanda As Double = 0
    ''' <summary>
    ''' Page size for the product list; CarregaEstiloListBoxItens overwrites it for each screen
    ''' width, and 20 matches its fallback branch.
    ''' </summary>
    Dim fRegistrosPorPagina As Integer = 20
    ''' <summary>
    ''' Total page count from the last product load; set to 1 when the page came back empty.
    ''' </summary>
    Dim fPaginas As Integer = 1
    ''' <summary>
    ''' Reset to 1 whenever products are loaded without paging.
    ''' </summary>
    Dim fPaginaAtual As Integer = 1

#End Region

    ''' <summary>
    ''' Builds the screen in a fixed order: CarregaImagens runs before any line that reads
    ''' pbVetImagensTelaPrincipal, and the font styles are loaded before they are applied to the
    ''' outlined labels.
    ''' </summary>
    Public Sub New()
        Try
            ' This call is required by the designer.
            InitializeComponent()
        Catch ex As Exception
            ' A failure here is only shown, and construction continues; the control assignments
            ' below depend on the named elements that InitializeComponent creates.
            MsgBox(ex.Message)
        End Try
        ' Add any initialization after the InitializeComponent() call.
        CarregaImagens()

        ' Each icon is read from the Skin folder under glCommander.Path, and ImageSourceConverter
        ' turns the path string into an ImageSource.
        cmdSairImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Botoes\sair.png")
        cmdTeleEntregaImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\delivery.png")
        cmdProducaoImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\baking.png")
        cmdBalcaoImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\balcao.png")
        cmdBalcao2Image.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\balcao2.png")
        cmdTelevisaoImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\television.png")
        cmdPesquisar.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\mnupesquisar.png")
        cmdMenuConfigImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Botoes\cmdMainWindow-Configuracao.png")
        cmdEntregueImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\entregue.png")
        cmdCancelarComandaImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Botoes\cmdCancelar.png")
        cmdBalancaImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\balanca.png")
        cmdReservasImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\mesa.png")

        cmdRetirarVemBuscar.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\vembuscar.png")

        cmdInternetImage.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Menu\internet.png")


        ' Start, close and items buttons get the images for "no open comanda";
        ' HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens restores these same indices (0, 61, 62)
        ' when pbComanda is zero.
        cmdIniciar.Background = pbVetImagensTelaPrincipal(0)
        cmdFechar.Background = pbVetImagensTelaPrincipal(61)
        cmdItens.Background = pbVetImagensTelaPrincipal(62)

        ' Digit buttons use consecutive image entries, 3 through 12 for 0 through 9, and entry 13
        ' for the clear key.
        cmdNum0.Background = pbVetImagensTelaPrincipal(3)
        cmdNum1.Background = pbVetImagensTelaPrincipal(4)
        cmdNum2.Background = pbVetImagensTelaPrincipal(5)
        cmdNum3.Background = pbVetImagensTelaPrincipal(6)
        cmdNum4.Background = pbVetImagensTelaPrincipal(7)
        cmdNum5.Background = pbVetImagensTelaPrincipal(8)
        cmdNum6.Background = pbVetImagensTelaPrincipal(9)
        cmdNum7.Background = pbVetImagensTelaPrincipal(10)
        cmdNum8.Background = pbVetImagensTelaPrincipal(11)
        cmdNum9.Background = pbVetImagensTelaPrincipal(12)
        cmdNumX.Background = pbVetImagensTelaPrincipal(13)

        cmdPDV.Background = pbVetImagensTelaPrincipal(57)
        cmdMesas.Background = pbVetImagensTelaPrincipal(43)
        cmdMenu.Background = pbVetImagensTelaPrincipal(53)
        lblBarra.Background = pbVetImagensTelaPrincipal(36)

        'Carrega os estilos de fontes
        CarregaEstilosFontesOutlined()

        'Aplica os estilos nos label que estão com outline
        AplicaEstiloFonteOutlined(cmdNumeroOutLine)
        AplicaEstiloFonteOutlined(lblComandaNumeroOutLine)
        AplicaEstiloFonteOutlined(lblTotalOutLine)
        AplicaEstiloFonteOutlined(lblMesaOutLine)
        AplicaEstiloFonteOutlined(lblClienteOutLine)
        AplicaEstiloFonteOutlined(lblTituloMesasOutLine)
        AplicaEstiloFonteOutlined(lblPaginaOutLine)


        ' Categories are bound before the category list style is chosen further down.
        CarregaCategorias()

        ' The first call clears fNumero and the display; the second appends the digit 1: "0" & "1"
        ' converts to 1, so the keypad starts showing 1.
        AtualizaNumero(0, True)
        AtualizaNumero(1, False)
        ' Publishes this window through a global, so other windows can reach it.
        pbFormPrincipal = Me

        ' When the taskbar is to stay visible, the window is left Normal so that AjustaResolucao
        ' can shrink it by the taskbar height; otherwise it covers the whole screen.
        If glMostrarBarraTarefasWindows Then
            WindowState = WindowState.Normal
        Else
            WindowState = WindowState.Maximized
        End If

        ' Sizing runs before the item style, and the item style sets the page size used by later
        ' product loads.
        AjustaResolucao()
        CarregaEstiloListBoxItens()
        CarregaEstiloListBoxCategorias()

        ' Loads the price list for this terminal before any product can be listed.
        Carrega_glListaPreco(glTerminal)

        AtivaDesativaTimerSite()

    End Sub

    ''' <summary>
    ''' Public so it can be called again when the setting changes. When enabled, the timer ticks
    ''' every 60 seconds; when disabled, it is stopped.
    ''' </summary>
    Public Sub AtivaDesativaTimerSite()
        If glImprimirSiteAutomatico Then
            TimerRefreshTimeImprimirSiteAutomatico.Interval = New TimeSpan(0, 0, 60)
            TimerRefreshTimeImprimirSiteAutomatico.Start()
        Else
            TimerRefreshTimeImprimirSiteAutomatico.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Chooses the product list style, the window background and the page size from glScreenWidth.
    ''' For example, a width of 1366 with the taskbar shown gives 24 items per page, and 30 without
    ''' it. A width of 1680 reuses the 1600x900 style but shows 30 items. Any unlisted width falls
    ''' back to the generic style and 20 items.
    ''' </summary>
    Public Sub CarregaEstiloListBoxItens()
        Dim fUrlStyles As Style

        Select Case glScreenWidth
            Case 1024 ' 1024 x 768
                fUrlStyles = Me.Resources("ItensCategoria1024x768")
                Principal.Background = pbVetImagensTelaPrincipal(14)
                fRegistrosPorPagina = 25
                Exit Select
            Case 1366, 1360 ' 1366 x 768
                fUrlStyles = Me.Resources("ItensCategoria1366x768")
                Principal.Background = pbVetImagensTelaPrincipal(47)
                If glMostrarBarraTarefasWindows Then
                    fRegistrosPorPagina = 24
                Else
                    fRegistrosPorPagina = 30
                End If
                Exit Select
            Case 1600 '1600 x 900
                fUrlStyles = Me.Resources("ItensCategoria1600x900")
                Principal.Background = pbVetImagensTelaPrincipal(51)
                fRegistrosPorPagina = 24
                Exit Select
            Case 1680 '1680
                fUrlStyles = Me.Resources("ItensCategoria1600x900")
                Principal.Background = pbVetImagensTelaPrincipal(51)
                fRegistrosPorPagina = 30
                Exit Select
            Case 1920 'Full Hd 1920 x 1080 
                fUrlStyles = Me.Resources("ItensCategoria1920x1080")
                Principal.Background = pbVetImagensTelaPrincipal(48)
                fRegistrosPorPagina = 24
                Exit Select
            Case Else
                fUrlStyles = Me.Resources("ItensCategoria")
                Principal.Background = pbVetImagensTelaPrincipal(14)
                fRegistrosPorPagina = 20
        End Select

        ' Every branch assigns fUrlStyles, so a style is always applied.
        ListBoxItens.Style = fUrlStyles

    End Sub

    ''' <summary>
    ''' Only the value 1 selects the icon style; any other value selects the text style.
    ''' </summary>
    Public Sub CarregaEstiloListBoxCategorias()
        Dim fUrlStyles As Style = Nothing
        If glCategoriaIconeBase64 = 1 Then
            fUrlStyles = Me.Resources("MenuCategoriaIcone")
        Else
            fUrlStyles = Me.Resources("MenuCategoria")
        End If
        ListBox1.Style = fUrlStyles
    End Sub

    ''' <summary>
    ''' Replaces the product style with the table layout; the next CarregaItensCategoria call
    ''' restores the product style.
    ''' </summary>
    Public Sub CarregaEstiloListBoxItens_Mesas()
        ListBoxItens.Style = Me.Resources("Mesas")
    End Sub

    ''' <summary>
    ''' Sets the window to the configured screen size. When the taskbar is shown, it subtracts the
    ''' difference between the screen bounds and the working area of the monitor holding this
    ''' window. For example, bounds of 768 and a working area of 728 give a height of 728.
    ''' </summary>
    Public Sub AjustaResolucao()
        Principal.MinWidth = glScreenWidth
        Principal.MinHeight = glScreenHeight
        Principal.Height = glScreenHeight
        Principal.Width = glScreenWidth


        If glMostrarBarraTarefasWindows Then
            Dim screen As Forms.Screen = Forms.Screen.FromHandle(New Interop.WindowInteropHelper(Me).Handle)
            Dim taskBarHeight As Integer = screen.Bounds.Height - screen.WorkingArea.Height
            If taskBarHeight > 0 Then
                Principal.MinHeight -= taskBarHeight
                Principal.Height -= taskBarHeight
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lists the active categories assigned to glTerminal that have at least one locally active
    ''' item, ordered by Ordem. The OUTER APPLY counts the items of each category so that empty
    ''' categories are dropped. RowNumber comes back as 0 from SQL and is renumbered in the loop
    ''' below.
    ''' </summary>
    Public Sub CarregaCategorias()
        Dim rs As New CentralCompumate.Net.Recordset
        Dim i As Integer
        Try
            glSQL1 = "SELECT 0 as RowNumber, TouchProdutoCategoria.Codigo, TouchProdutoCategoria.Nome, TouchProdutoCategoria.Ordem, TouchProdutoCategoria.Icone 
                      FROM TouchProdutoCategoria 
                      INNER JOIN TouchProdutoCategoriaTerminal on TouchProdutoCategoria.Codigo = TouchProdutoCategoriaTerminal.Categoria and TouchProdutoCategoriaTerminal.Terminal = " & glTerminal & " AND TouchProdutoCategoria.Inativo = 0 
                      OUTER APPLY (SELECT COUNT(Produto) AS Quantidade FROM TouchProdutoCategoriaItem TPCI WHERE TPCI.Categoria = TouchProdutoCategoria.Codigo AND TPCI.InativoLocal = 0) AS T
                      WHERE T.Quantidade > 0
                      Order by TouchProdutoCategoria.Ordem "

            rs.OpenService(glSQL1, "TouchProdutoCategoria")
            While Not rs.EOF
                ' i starts at the Integer default of 0, so rows are numbered 0, 1, 2 in query
                ' order.
                rs.Fields("RowNumber") = i
                i = i + 1

                ' An empty icon is replaced by a fixed base64 image string, so the icon style
                ' always has data to bind.
                If rs.Fields("Icone") = "" Then
                    rs.Fields("Icone") = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABAQMAAAAl21bKAAAAA1BMVEUAAACnej3aAAAAAXRSTlMAQObYZgAAAApJREFUCNdjYAAAAAIAAeIhvDMAAAAASUVORK5CYII="
                End If

                rs.MoveNext()
            End While

            ' The view is bound after the loop, so the renumbered rows and filled icons are what
            ' the list shows.
            ListBox1.ItemsSource = rs.DataTable.DefaultView
        Catch ex As Exception
            ExibeMensagem(ex.Message, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            ' The log entry carries the full SQL text with the error, for diagnosis.
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL1 & ") erro (" & ex.Message & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Loads one page of the products in a category into ListBoxItens. With byUsarPaginacao False,
    ''' it always shows page 1. byPaginas is not read here; the page count is recomputed into
    ''' fPaginas.
    ''' </summary>
    Public Sub CarregaItensCategoria(byCategoria As Double, Optional byUsarPaginacao As Boolean = False, Optional byPaginaIr As Integer = 1, Optional byPaginas As Integer = 1)
        Dim rs As New CentralCompumate.Net.Recordset
        Dim rsDisponivel As New CentralCompumate.Net.Recordset
        ' The paging bar is hidden first, so it stays hidden if the query fails.
        dpPaginacao.Visibility = Visibility.Hidden
        ' Re-derives fRegistrosPorPagina and restores the product style in case the table layout
        ' was showing.
        CarregaEstiloListBoxItens()
        ' With the processed price table, glSQL1 starts with the SQL from
        ' Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente and the product query is
        ' appended to it. The count query uses fQuery alone, so the prefix is not repeated for the
        ' count.
        If glUtilizarTabelaListaPrecoProcessada Then
            glSQL1 = Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente()
        Else
            glSQL1 = ""
        End If

        Dim fQuery As String
        fQuery = "Select Produto.Medida as Tamanho, Codigo, CASE WHEN ISNULL(ComandaCombo.ProdutoVinculado, 0) = 0 THEN Nome ELSE ComandaCombo.Descricao END AS Nome, "
        fQuery = fQuery & "'' as Disponivel, "
        ' A product that has linked combo rows is priced as the sum of quantity times price over
        ' those rows; for example, 2×5.00 plus 1×3.00 gives 13.00. Other products take the list
        ' price.
        fQuery = fQuery & "case Isnull(ProdutoVinculado, 0) when 0 then TLP.Preco else (Select Sum(CC.Quantidade * CC.Preco) From ComandaCombo CC Where CC.ProdutoVinculado = Produto.Codigo) end as EXPrecoVenda, "

        ' Price visibility travels as a text column: "Collapsed" when glUF is "SC", "Visible"
        ' otherwise.
        If glUF <> "SC" Then
            fQuery = fQuery & "'Visible' as ValorDoItemVisibility, "
        Else
            fQuery = fQuery & "'Collapsed' as ValorDoItemVisibility, "
        End If

        ' The image is the smallest type-0 file name, prefixed with "tn_" under the Imagens
        ' folder. A product with no file yields NULL, because concatenating NULL in SQL Server
        ' gives NULL, so ISNULL substitutes noimagefound.png.
        fQuery = fQuery & "Isnull(('" & glCommander.Path & "\Imagens\tn_' + Min(ProdutoArquivo.Arquivo)), '" & glCommander.Path & "\Skin\Botoes\noimagefound.png') as Arquivo, Isnull(Min(ProdutoArquivo.Tipo), 0) as Tipo, Isnull(Min(ProdutoArquivo.Item), 0) as Item, ISNULL(min(produtoarquivo.Controle), 0) as ControleImage, Produto.BalancaTipo, TouchProdutoCategoriaItem.ProibidoMenor "
        fQuery = fQuery & "from produto "

        ' Prices come either from the ComandaListaPreco rows for the current operator and list, or
        ' from the TabelaListaPreco function evaluated for today's date.
        If glUtilizarTabelaListaPrecoProcessada Then
            fQuery = fQuery & "INNER JOIN ComandaListaPreco TLP on TLP.Operador = " & glUsuario & " and TLP.Lista = " & glListaPreco & " and TLP.Produto = Produto.Codigo and TLP.Un = Produto.Unidade "
        Else
            fQuery = fQuery & "INNER JOIN TabelaListaPreco (" & glListaPreco & ", '" & Now.ToString("yyyy-MM-dd") & "', 0, 0) TLP on TLP.Produto = Produto.Codigo and TLP.Un = Produto.Unidade "
        End If

        ' Keeps only the products in the requested category, and the second join keeps only those
        ' whose category is enabled on this terminal.
        fQuery = fQuery & "inner join TouchProdutoCategoriaItem on TouchProdutoCategoriaItem.Produto = Produto.Codigo and TouchProdutoCategoriaItem.InativoLocal = 0 And TouchProdutoCategoriaItem.Categoria = " & byCategoria & " "
        fQuery = fQuery & "inner join TouchProdutoCategoriaTerminal on TouchProdutoCategoriaTerminal.Categoria = TouchProdutoCategoriaItem.Categoria And TouchProdutoCategoriaTerminal.Terminal = " & glTerminal & " "
        fQuery = fQuery & "left join produtoarquivo "
        fQuery = fQuery & "on produto.codigo = produtoarquivo.produto And produtoarquivo.tipo =0 "
        fQuery = fQuery & "Left Join ComandaCombo on ComandaCombo.ProdutoVinculado = Produto.Codigo "
        ' Zero-priced and inactive products never appear.
        fQuery = fQuery & "where TLP.Preco > 0 and Produto.Inativo = 0 "
        ' The GROUP BY is needed by the Min aggregates over produtoarquivo, so several image files
        ' still give one row per product and combo description.
        fQuery = fQuery & "group by Codigo, Nome, TLP.Preco, TouchProdutoCategoriaItem.Ordem, BalancaTipo, TouchProdutoCategoriaItem.ProibidoMenor, ProdutoVinculado, Produto.Medida, ComandaCombo.Descricao "
        glSQL1 += fQuery
        ' ORDER BY goes only into glSQL1, because SQL Server rejects ORDER BY inside the derived
        ' table of the count query.
        glSQL1 += "order by TouchProdutoCategoriaItem.Ordem  "

        Dim fTotalRegistros As Long = 0

        Try
            If Not byUsarPaginacao Then
                byPaginaIr = 1
                fPaginaAtual = 1
            End If

            ' Asks the service for page byPaginaIr of fRegistrosPorPagina rows; fTotalRegistros is
            ' then read as the total row count.
            rs.OpenServicePAGE(glSQL1, "Produto", , byPaginaIr, fRegistrosPorPagina, fTotalRegistros, "Select count(0) from (" & fQuery & ") T")


            If Not rs.EOF Then
                ' For example, 53 rows at 25 per page gives Ceiling(2.12) = 3 pages.
                fPaginas = Math.Ceiling(fTotalRegistros / fRegistrosPorPagina)
            Else
                fPaginas = 1
            End If

            ' The bar appears only when there is more than one page, labelled, for example, "2 de
            ' 3".
            If fTotalRegistros > fRegistrosPorPagina Then

                lblPaginaOutLine.Text = byPaginaIr & " de " & fPaginas

                dpPaginacao.Visibility = Visibility.Visible
            Else
                dpPaginacao.Visibility = Visibility.Hidden
            End If

        Catch ex As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL1 & ") erro (" & ex.Message & ")")
            ExibeMensagem(ex.Message, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            ' On error, the list keeps whatever it was bound to before.
            Exit Sub
        End Try


        ' Runs one availability query per row on the page. A value of -9999 leaves Disponivel
        ' empty; other values are formatted with group separators and up to three decimals, plus a
        ' trailing space.
        If glMostrarEstoqueDiario Then
            While Not rs.EOF
                glSQL2 = RetornaSqlQtdeItensDisponiveisParaDataEntrega(rs.Fields("Codigo"))
                rsDisponivel.OpenService(glSQL2, "Comanda")
                If Not rsDisponivel.EOF Then
                    If rsDisponivel.Fields("Disponivel") <> (-9999) Then
                        rs.Fields("Disponivel") = Format(CDec(rsDisponivel.Fields("Disponivel")), "#,###,##0.###") & " "
                    End If
                End If
                rs.MoveNext()
            End While
        End If

        ' Hides the table title and its margin, so products use the full list area.
        MostraOcultaTituloMesas(False)

        ListBoxItens.ItemsSource = rs.DataTable.DefaultView
    End Sub

    ''' <summary>
    ''' Showing the title shifts the list down 60 pixels to make room for it.
    ''' </summary>
    Public Sub MostraOcultaTituloMesas(byMostra As Boolean)
        If Not byMostra Then
            lblTituloMesas.Visibility = Visibility.Collapsed
            ListBoxItens.Margin = New Thickness(0)
        Else
            lblTituloMesas.Visibility = Visibility.Visible
            ListBoxItens.Margin = New Thickness(0, 60, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Opens the comanda/table dialog modally; ShowDialog blocks until it closes, and then the
    ''' header and lists are refreshed.
    ''' </summary>
    Public Sub ExibeTelaNumeroComanda() Handles lblComandaNumero.DataContextChanged
        Dim ComandaMesa As New ComandaMesa
        ComandaMesa.Owner = Me
        ComandaMesa.ShowDialog()
        SetaComandaAbrir()
    End Sub

    ''' <summary>
    ''' Order matters: the labels and pbComanda-driven state are set first, then totals and items,
    ''' then layout, and last the button colours, which read pbComanda.
    ''' </summary>
    Public Sub SetaComandaAbrir()

        SetComanda()
        AtualizaTotal()
        AtualizaItens()

        GridPrincipal.UpdateLayout()

        HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens()

    End Sub

    ''' <summary>
    ''' Button images switch to their "comanda open" versions when pbComanda is positive. Focus
    ''' returns to txtFocus so keyboard input has a target.
    ''' </summary>
    Public Sub HabilitaDesabilitaCorBotoes_Iniciar_Fechar_Itens()
        If pbComanda > 0 Then
            cmdIniciar.Background = pbVetImagensTelaPrincipal(60)
            cmdFechar.Background = pbVetImagensTelaPrincipal(1)
            cmdItens.Background = pbVetImagensTelaPrincipal(2)
        Else
            cmdIniciar.Background = pbVetImagensTelaPrincipal(0)
            cmdFechar.Background = pbVetImagensTelaPrincipal(61)
            cmdItens.Background = pbVetImagensTelaPrincipal(62)
        End If
        txtFocus.Focus()
    End Sub

    Public Sub ExibeTelaItens()
        Dim ComandaItens As New ComandaItens

        ' Without a comanda number, the items dialog is not shown; a toast explains why.
        If pbComanda = 0 Then
            MSGToast(myToast, "É necessário um número de comanda!", Toast.Toast.ToastDuration.Short, 36, 650, New Thickness(0, 0, 0, 10), Toast.Toast.AnimationStyle.Top)
            Exit Sub
        End If

        ComandaItens.Owner = Me
        ComandaItens.ShowDialog()

        AtualizaTotal()
        AtualizaItens()

        GridPrincipal.UpdateLayout()

    End Sub

    ''' <summary>
    ''' The sender's DataContext is a row of the category view, read late-bound by the "codigo"
    ''' column. Focus is set before and after loading.
    ''' </summary>
    Private Sub ContentControl_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        txtFocus.Focus()
        CarregaItensCategoria(sender.datacontext("codigo"))
        txtFocus.Focus()
    End Sub

    Private Sub ContentControl_MouseDoubleClick_1(sender As Object, e As MouseButtonEventArgs)
        ' The double-clicked product control is passed as-is to GravaItem.
        GravaItem(sender)
    End Sub

    Private Sub CmdNum1_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum1.Click
        AtualizaNumero(1, False)
    End Sub

    Private Sub CmdNum2_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum2.Click
        AtualizaNumero(2, False)
    End Sub

    Private Sub CmdNum3_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum3.Click
        AtualizaNumero(3, False)
    End Sub

    Private Sub CmdNum4_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum4.Click
        AtualizaNumero(4, False)
    End Sub

    Private Sub CmdNum5_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum5.Click
        AtualizaNumero(5, False)
    End Sub

    Private Sub CmdNum6_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum6.Click
        AtualizaNumero(6, False)
    End Sub


    Private Sub CmdNum7_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum7.Click
        AtualizaNumero(7, False)
    End Sub

    Private Sub CmdNum8_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum8.Click
        AtualizaNumero(8, False)
    End Sub

    Private Sub CmdNum9_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum9.Click
        AtualizaNumero(9, False)
    End Sub

    Private Sub CmdNum0_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum0.Click
        AtualizaNumero(0, False)
    End Sub

    Private Sub CmdNumX_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumX.Click
        ' Clears the keypad and re-applies the window size.
        AtualizaNumero(-1, True)

        AjustaResolucao()

    End Sub

    ''' <summary>
    ''' Value typed on the keypad, kept between clicks and readable from outside.
    ''' </summary>
    Public fNumero As Decimal

    ''' <summary>
    ''' Appends a digit by string concatenation while the current text is shorter than 8 characters.
    ''' For example, 12 then 3 gives "123", which is 123. At zero, "0" &amp; "5" gives 5, so leading
    ''' zeros never accumulate. With byApagar True, byNumero is ignored.
    ''' </summary>
    Public Sub AtualizaNumero(byNumero As Double, Optional byApagar As Boolean = False)

        If byApagar Then
            fNumero = 0
            cmdNumeroOutLine.Text = ""
            Exit Sub
        End If

        If Len(fNumero.ToString()) < 8 Then
            fNumero = CDbl(fNumero.ToString() & byNumero.ToString())
            cmdNumeroOutLine.Text = fNumero
        End If

    End Sub

    Private Sub CmdNumero_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumero.Click
        ' Resets the value to 1 and shows it on the button itself, not on the outlined label.
        fNumero = 1
        cmdNumero.Content = fNumero
    End Sub

    ''' <summary>
    ''' With byZerar True, it clears only the labels and leaves pbComanda and pbMesa untouched. A
    ''' numeroComanda of 0 keeps the current pbComanda. The client label checks delivery first, then
    ''' pickup, then an ordinary comanda.
    ''' </summary>
    Public Sub SetComanda(Optional numeroComanda As Double = 0, Optional byZerar As Boolean = False)

        If byZerar Then
            lblComandaNumeroOutLine.Text = ""
            lblMesaOutLine.Text = ""
            lblMesaOutLine.Visibility = Visibility.Collapsed
            Exit Sub
        End If

        If numeroComanda > 0 Then
            pbComanda = numeroComanda
        End If

        If pbComanda > 0 Then
            lblComandaNumeroOutLine.Text = pbComanda.ToString
        Else
            lblComandaNumeroOutLine.Text = ""
        End If

        If pbMesa > 0 Then
            lblMesaOutLine.Visibility = Visibility.Visible
        Else
            lblMesaOutLine.Visibility = Visibility.Collapsed
        End If

        If pbMesa > 0 Then
            lblMesaOutLine.Text = pbMesa.ToString
        Else
            lblMesaOutLine.Text = ""
        End If

        ' Old client text is cleared first; the branches below only ever make the label visible.
        LimpaNomeCliente()

        If pbComandaTeleEntrega > 0 Then

            If Not glUsarTeleEntregaSimplificado Then
                lblClienteOutLine.Text = "(TELE ENTREGA) - " & RetornaNomeClienteTeleEntregaVemBuscar(pbClienteComandaTeleEntregaVemBuscar)
            Else
                ' In simplified mode, a name of "." or an empty name shows the prefix alone.
                If pbNomeVemBuscarTeleEntrega = "." Or pbNomeVemBuscarTeleEntrega = "" Then
                    lblClienteOutLine.Text = "(TELE ENTREGA)"
                Else
                    lblClienteOutLine.Text = "(TELE ENTREGA) - " & pbNomeVemBuscarTeleEntrega
                End If
            End If
            ' In full mode the text always carries a prefix, so this test passes.
            If lblClienteOutLine.Text <> "" Then
                lblClienteOutLine.Visibility = Visibility.Visible
            End If

        ElseIf pbComandaVemBuscar > 0 Then

            If Not glUsarTeleEntregaSimplificado Then
                lblClienteOutLine.Text = "(VEM BUSCAR) - " & RetornaNomeClienteTeleEntregaVemBuscar(pbClienteComandaTeleEntregaVemBuscar)
            Else
                If pbNomeVemBuscarTeleEntrega = "." Or pbNomeVemBuscarTeleEntrega = "" Then
                    lblClienteOutLine.Text = "(VEM BUSCAR)"
                Else
                    lblClienteOutLine.Text = "(VEM BUSCAR) - " & pbNomeVemBuscarTeleEntrega
                End If
            End If

            If lblClienteOutLine.Text <> "" Then
                lblClienteOutLine.Visibility = Visibility.Visible
            End If
        Else
            ' For an ordinary comanda, the name comes from the database; an empty result leaves
            ' the label as LimpaNomeCliente left it.
            If pbComanda > 0 Then
                lblClienteOutLine.Text = RetornaNomeCliente(pbComanda)
                If lblClienteOutLine.Text <> "" Then
                    lblClienteOutLine.Visibility = Visibility.Visible
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the client of a comanda, using Documento when Nome is empty, and also sets
    ''' glCliente as a side effect. The name is shortened: three or more words keep the first two
    ''' and the last, so "Ana Maria Souza Lima" becomes "Ana Maria Lima"; one or two words are kept
    ''' whole. Splitting on single spaces turns repeated spaces into empty words.
    ''' </summary>
    Public Function RetornaNomeCliente(byComanda As Double) As String
        Dim rs As New CentralCompumate.Net.Recordset
        Dim res As String
        res = ""
        glSQL1 = "Select ComandaCadastro.Codigo As Comanda, ComandaCadastro.HoraEntrada, "
        glSQL1 += "Forcli.Codigo as Cliente, case Forcli.Nome when '' then Forcli.Documento else Forcli.Nome end as NomeCliente "
        glSQL1 += "From ComandaCadastro "
        glSQL1 += "Inner Join Forcli on Forcli.Codigo = ComandaCadastro.Cliente "
        glSQL1 += "where ComandaCadastro.Codigo = " & byComanda
        rs.OpenService(glSQL1, "ComandaCadastro")
        If Not rs.EOF Then
            Dim fNomeCliente As String
            Dim NomeCliente() As String = rs.Fields("NomeCliente").Split(New Char() {" "c})
            glCliente = rs.Fields("Cliente")
            If NomeCliente.Length > 1 Then
                If NomeCliente.Length > 2 Then
                    fNomeCliente = NomeCliente(0) & " " & NomeCliente(1) & " " & NomeCliente(NomeCliente.Length - 1)
                Else
                    fNomeCliente = NomeCliente(0) & " " & NomeCliente(1)
                End If
            ElseIf NomeCliente.Length = 1 Then
                fNomeCliente = NomeCliente(0)
            Else
                fNomeCliente = ""
            End If

            res = fNomeCliente
        End If
        ' Returns "" when the comanda has no matching row.
        Return res
    End Function
End Class
