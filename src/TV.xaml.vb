' Shows the open order items that need production in a full-screen WPF list, and re-queries them
' every five seconds. The constructor loads the bullet images, sets the background and size, and
' applies the ItensTV style. Loaded clears the pbPrint fields, calls VerificaImprimir, fills the
' list once and starts the timer. Each Tick rebuilds the SQL from fMesa, fOrdenar and the global
' terminal, sector and screen width, then rebinds the ListBox. Escape closes the window, and
' Ctrl+C opens ConfiguracaoRetaguarda only when OperadorPodeExcluirItem allows it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CentralCompumate.Net

Public Class MainWindow

    ''' <summary>
    ''' WithEvents is needed so that the Handles clause on TimerRefreshTimeTick attaches to this
    ''' timer's Tick event.
    ''' </summary>
    Private WithEvents TimerRefreshTime As New DispatcherTimer

    ''' <summary>
    ''' Both fields are pasted verbatim into the query. fOrdenar supplies the ORDER BY clause and
    ''' fMesa an extra WHERE fragment, so each must be empty or start with a valid SQL keyword.
    ''' </summary>
    Dim fOrdenar As String
    Dim fMesa As String

    Sub New()

        ' If InitializeComponent throws, only the message is shown and the constructor keeps
        ' running.
        Try
            InitializeComponent()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        CarregaImagens()

        sNovo.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Geral\bullet-red.png")
        sProducao.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Geral\bullet-yellow.png")
        sAguardandoEntrega.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Geral\bullet-green.png")

        ' This is set after CarregaImagens runs and reads entry 55 of pbVetImagensTelaPrincipal.
        TerminalView.Background = pbVetImagensTelaPrincipal(55)

        AjustaResolucao()

        Dim styleItensTV As Style = Resources("ItensTV")
        ListBoxItensTV.Style = styleItensTV

    End Sub

    Sub AjustaResolucao()

        TerminalView.MinWidth = glScreenWidth
        TerminalView.MinHeight = glScreenHeight
        TerminalView.Height = glScreenHeight
        TerminalView.Width = glScreenWidth

    End Sub

    Sub CarregaItensTV()
        Dim rst As New Recordset

        Dim lSetor As String = ""
        If glSetor <> 0 Then
            lSetor = " and Setor = " & glSetor & " "
        End If

        glSQL2 = "isnull((select stuff(( select ', ' + Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + touchObservacao.Nome else touchObservacao.Nome end "
        glSQL2 += "from Comanda C "
        glSQL2 += "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL2 += "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
        glSQL2 += "where C.Controle = Comanda.Controle "
        glSQL2 += "for xml path ('') ), 1, 2, '')), '') "

        glSQL1 = "select TouchSetorProducao.Codigo as Setor, TouchProdutoCategoriaItem.Produzido, SUBSTRING(Produto.Nome, 1, 80) as Itens, Comanda.Controle, Comanda.Comanda, Comanda.Mesa, case Mesa when 0 then 'Hidden' else 'Visible' end as Visibility_Mesa, Comanda.Produto, Convert(float,Comanda.Quantidade) - Convert(float,Comanda.QuantidadePaga) as Quantidade, Comanda.ValorUnitario, Comanda.Encerrada, Comanda.Data, case isnull(Comanda.Observacao,'') when '' then '' else CHAR(13)+CHAR(10) + Comanda.Observacao end as Observacao, "
        glSQL1 += "case Produzido when 0 then 30 else status end as Status "
        ' Single quotes in the path are doubled so the SQL literal stays valid. The "tn_" prefix
        ' is added when glUtilizarImagensProcessadas is set, and min() picks one file per grouped
        ' row.
        glSQL1 &= ",('" & glCommander.Path.Replace("'", "''") & "\Imagens\" & IIf(glUtilizarImagensProcessadas, "tn_", "") & "' + min(produtoarquivo.Arquivo)) as Arquivo "
        ' With a width of 1920, 1920/4 = 480, so this column is 463 and
        ' LarguraAdicionaisObservacao is 346. CInt rounds halves to even, so 1366/4 = 341.5
        ' becomes 342.
        glSQL1 &= "," & CInt(glScreenWidth / 4) - 17 & " as Largura, "
        ' Produzido is checked first. Otherwise status 10, 20 or 21 gives '#FFFFFF00', 30 gives
        ' '#FF90EE90', and 0 falls through to '#EF9A9A'.
        glSQL1 += "case Produzido when 0 then '#FF90EE90' else (case Status when 10 then '#FFFFFF00' when 30 then '#FF90EE90' when 20 then '#FFFFFF00' when 21 then '#FFFFFF00' Else '#EF9A9A' end) End as Cor, "
        glSQL1 &= "case " & glSQL2 & " when '' then '' else CHAR(13)+CHAR(10) + " & glSQL2 & " end as Adicionais, "
        glSQL1 &= CInt(glScreenWidth / 4) - 134 & " as LarguraAdicionaisObservacao, "
        ' A row with no ComandaTransferencia match yields 0 and therefore 'Collapsed'. The next
        ' two columns return 0 in the same case.
        glSQL1 += "Case when Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) > 0 then 'Visible' else 'Collapsed' end as ComandaMesaOrigemVisibility, "
        glSQL1 += "Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) as ComandaOrigem, "
        glSQL1 += "Isnull((Select MesaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By MesaOrigem), 0) as MesaOrigem "
        glSQL1 += "from Comanda "
        glSQL1 += "inner Join Produto on Produto.Codigo = Comanda.Produto "
        glSQL1 += "inner Join ProdutoArquivo on produtoarquivo.produto = produto.codigo And produtoarquivo.tipo = 0 "
        glSQL1 += "inner join TouchProdutoCategoriaItem on TouchProdutoCategoriaItem.Produto = Produto.Codigo and TouchProdutoCategoriaItem.InativoLocal = 0 "
        glSQL1 &= "inner join TouchProdutoCategoriaTerminal on TouchProdutoCategoriaTerminal.Categoria = TouchProdutoCategoriaItem.Categoria and TouchProdutoCategoriaTerminal.Terminal = " & glTerminal & " "
        glSQL1 += "left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto "
        glSQL1 += "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "
        ' lSetor is empty when glSetor is 0, so no sector filter is applied.
        glSQL1 &= "where Produzido <> 0 and status IN (0,10,20,21,30) and Comanda.Comanda > 0 " & fMesa & " " & lSetor
        glSQL1 += "group by Produto.Nome, Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Status, Comanda.Encerrada, Comanda.Data, Comanda.Observacao, TouchProdutoCategoriaItem.Produzido, TouchSetorProducao.Codigo "
        glSQL1 += fOrdenar

        rst.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        ' An empty result clears fMesa, so the next refresh runs without the table filter.
        If rst.EOF Then
            fMesa = ""
        End If

        ListBoxItensTV.ItemsSource = rst.DataTable.DefaultView

    End Sub

    Private Sub TV_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Input.Key.Escape Then
            Encerrar(0)
        End If

    End Sub

    ''' <summary>
    ''' Option 1 asks for confirmation and ends the whole application. Any other value closes only
    ''' this window.
    ''' </summary>
    Sub Encerrar(Optional byOption As Byte = 0)

        If byOption = 1 Then

            If ExibeMensagem("Deseja encerrar a aplicação?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) = True Then
                Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown
                Application.Current.Shutdown()
            End If

            Exit Sub
        End If

        ' The timer is stopped before closing so that no later Tick re-queries for a closed
        ' window.
        TimerRefreshTime.Stop()
        Close()

    End Sub


    Private Sub TV_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        fMesa = ""
        fOrdenar = "order by status desc, Data, Mesa"

        pbPrintMesa = ""
        pbPrintComanda = ""
        pbPrintItem = ""
        pbPrintAdicionais = ""
        pbPrintObs = ""

        VerificaImprimir()
        CarregaItensTV()

        TimerRefreshTime.Interval = New TimeSpan(0, 0, 5)
        TimerRefreshTime.Start()

    End Sub

    Private Sub TimerRefreshTimeTick(sender As Object, e As EventArgs) Handles TimerRefreshTime.Tick

        CarregaItensTV()

    End Sub

    Private Sub TV_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyUp

        ' The check runs on KeyUp of C while either Ctrl key is still held down.
        If (Input.Keyboard.IsKeyDown(Input.Key.LeftCtrl) Or Input.Keyboard.IsKeyDown(Input.Key.RightCtrl)) And e.Key = Input.Key.C Then
            Dim ConfigRetaguarda As New ConfiguracaoRetaguarda With {.Owner = Me}
            If OperadorPodeExcluirItem() = True Then
                ConfigRetaguarda.ShowDialog()
            Else
                ExibeMensagem("Operador não tem Permissão para acessar as Configurações!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            End If
        End If

    End Sub

End Class
