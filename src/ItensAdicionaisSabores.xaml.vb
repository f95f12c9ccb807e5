' Lets the operator pick flavors, add-ons and a second add-on list for one order line, identified
' by pbComandaControle, and writes each button choice at once as a ComandaItemObservacao row. Each
' list load asks MontaSelectCarregaAdicionais for two queries. The first is filtered by option
' type and feeds the ListBox. The second feeds the header text, the flavor size limit, the running
' counters and fSqlCalcularTotal, which CalcularValorTotal reruns after every change. fCategoria
' is shared state read inside the query builder, so callers set it to the right tab's category
' before loading, and RetornaTipoTouchObservacao sets it back to the visible tab's. Row buttons
' store their RowNumber in a PreviewMouseLeftButtonUp handler before the Click handler reads the
' list item at that position, and closing through OK or Escape writes the free-text note back to
' the Comanda row.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

Imports System.Text.RegularExpressions
Imports System.Data
Imports CentralCompumate.Net
Imports TouchTerminalVenda.ItensAdicionaisSabores


Partial Public Class ItensAdicionaisSabores
    ''' <summary>
    ''' Set when AbrirTecladoVirtual starts the on-screen keyboard; FecharTecladoVirtual clears it
    ''' and only then moves focus to cmdOK.
    ''' </summary>
    Dim fOSK As Boolean
    ''' <summary>
    ''' Product of the order line; the category queries join on it, so it must be set before
    ''' categories are loaded or OK is pressed.
    ''' </summary>
    Public pbProduto As Double
    ''' <summary>
    ''' Controle of the Comanda row being edited; it is concatenated into every query and write, so
    ''' it must be set before the window loads.
    ''' </summary>
    Public pbComandaControle As Double
    ''' <summary>
    ''' Copied from the global setting in Window_Loaded; both AbrirTecladoVirtual overloads read it.
    ''' </summary>
    Dim fUtilizarTecladoVirtual As Boolean

    ''' <summary>
    ''' Count of recorded "add" options (Acao 0). CarregaAdicionais rebuilds it and the toggle and
    ''' quantity handlers move it by one per click. GravaItemAdicional compares it with
    ''' glMaxAdicionarObsAUX.
    ''' </summary>
    Dim fQtdeMaxAdicionarObs As Integer
    ''' <summary>
    ''' Count of recorded "remove" options (Acao 1), compared with glMaxRemoverObsAUX in
    ''' GravaItemAdicional.
    ''' </summary>
    Dim fQtdeMaxRemoverObs As Integer

    ''' <summary>
    ''' Sum of Qtde over recorded flavor rows. GravaItemSabor keeps it at or below fTamanhoMAX, and
    ''' AtualizaTamanho shows it as "parts/max".
    ''' </summary>
    Dim fQtdeSabores As Integer
    ''' <summary>
    ''' Running total of quantities in the second add-on list, rebuilt by CarregaAdicionaisII and
    ''' projected by GravaItemAdicionalII before its limit check.
    ''' </summary>
    Dim fQtdeAdicionalII As Integer
    ''' <summary>
    ''' Produto.Medida read through the Tamanho column: the number of flavor parts the product
    ''' allows.
    ''' </summary>
    Dim fTamanhoMAX As Integer
    ''' <summary>
    ''' Category of the list being loaded. MontaSelectCarregaAdicionais and the count queries join
    ''' on it when it is above zero; zero means no category is chosen.
    ''' </summary>
    Dim fCategoria As Integer
    ''' <summary>
    ''' The three per-tab fields remember each tab's chosen category so that switching tabs restores
    ''' it; zero means none.
    ''' </summary>
    Dim fCategoriaSabor As Integer = 0
    Dim fCategoriaAdicional As Integer = 0
    Dim fCategoriaAdicional2 As Integer = 0

    ''' <summary>
    ''' Border of the last clicked category button. The next click paints it white, and the
    ''' mouse-leave handler uses it to keep the selected category highlighted.
    ''' </summary>
    Dim fToggleButton As Border

    ''' <summary>
    ''' TextBlock inside fToggleButton whose "txtNome" run identifies the selected category by name
    ''' on mouse leave.
    ''' </summary>
    Dim fTxtCategoria As TextBlock

    ''' <summary>
    ''' Second query of the most recent list load, not filtered by option type. CalcularValorTotal
    ''' strips filters from this text, so the total follows whichever list was loaded last.
    ''' </summary>
    Dim fSqlCalcularTotal As String
    ''' <summary>
    ''' Unpaid quantity times unit price of the base line, added on top of the option values in the
    ''' total.
    ''' </summary>
    Dim fValorDoItem As Decimal
    Dim fLoaded As Boolean
    ''' <summary>
    ''' Visible tab code: 0 flavors, 1 add-ons, 2 second add-ons. RetornaTipoTouchObservacao sets it
    ''' and CarregarLists reads it.
    ''' </summary>
    Dim fTab As Byte = 0
    ''' <summary>
    ''' Index of the flavor row last touched, taken from its RowNumber; CmdUP and CmdDOWN use it to
    ''' update the same row in the table and in the view.
    ''' </summary>
    Dim fPositionSabores As Integer
    ''' <summary>
    ''' Index in ListBoxAdicionais2 of the row last touched, set the same way from RowNumber.
    ''' </summary>
    Dim fPositionAdicionalII As Integer
    ''' <summary>
    ''' True between a swallowed space key-down and its key-up, so that key-up does not rewrite the
    ''' quantity.
    ''' </summary>
    Dim fKeySpace As Boolean

    ''' <summary>
    ''' Recordset behind ListBoxSabores. CarregaSabores replaces it with a new instance each time,
    ''' and quantity edits write to its DataTable row at fPositionSabores.
    ''' </summary>
    Dim fTblListViewSabores As New Recordset

    ''' <summary>
    ''' Filled by MontaListaSabores with one entry per flavor row whose quantity is above zero.
    ''' </summary>
    ReadOnly fListSabor As New List(Of Sabor)
    ''' <summary>
    ''' Becomes True once CarregaCategoriasSaboresAdicionais finds a category with Quantidade above
    ''' zero. From then on a category click replaces the add limit with that category's Quantidade
    ''' and sets the remove limit to "-1".
    ''' </summary>
    Dim fTemQtdeDefinidaNaCategoria As Boolean = False

    ''' <summary>
    ''' Per-window copies of the global limits, kept as strings. GravaItemAdicional skips its check
    ''' when one is empty, and GravaItemAdicionalII applies a limit only when its Val is above zero.
    ''' </summary>
    Dim glMaxAdicionarObsAUX As String = glMaxAdicionarObs
    Dim glMaxRemoverObsAUX As String = glMaxRemoverObs

    ''' <summary>
    ''' Reset to zero on every category click and set to the category's Quantidade when an add-on
    ''' tab is active.
    ''' </summary>
    Dim fQtdeMaxDaCategoriaAdicional As Integer = 0

    ''' <summary>
    ''' One chosen flavor and its number of parts, as collected by MontaListaSabores.
    ''' </summary>
    Public Class Sabor
        Public Property Qtde As Decimal
        Public Property Codigo As Integer

    End Class

    ''' <summary>
    ''' The filter lists are filled here before any list load, because the RetornaOpcao functions
    ''' read the selected row of ListBoxAcao and ListBoxComposicao when the queries are built.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
    Handles Me.Loaded
        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        WindowItensAdicionais.Background = pbVetImagensTelaPrincipal(46)
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual
        CarregaAcoes()
        CarregaObservacao()
        CarregaComposicao()

        MostrarOcultarTabAdicionalQtde()
    End Sub


    Sub CarregaAcoes()
        Dim ltblI As New Recordset
        glSQL2 = "Select * From (select 1 as Selecionado, '' as Acao, 'Todos' as Nome Union " & _
                               "select 0 as Selecionado, '0' as Acao, 'Adicionar' as Nome Union " & _
                               "select 0 as Selecionado, '1' as Acao, 'Remover' as Nome) T"
        ltblI.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ListBoxAcao.ItemsSource = ltblI.DataTable.DefaultView
    End Sub

    ''' <summary>
    ''' Runs the type-2 list query with no extra filter. When the line's product has no active
    ''' options of that type, the second add-on tab is hidden.
    ''' </summary>
    Private Sub MostrarOcultarTabAdicionalQtde()
        Dim tblAux As New Recordset

        glSQL2 = MontaSelectCarregaAdicionais(False, "", 2, True, False)

        tblAux.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)

        If tblAux.RecordCount = 0 Then
            tabItemAdicionais2.Visibility = Visibility.Hidden
        Else
            tabItemAdicionais2.Visibility = Visibility.Visible
        End If

    End Sub

    Public Function RetornaOpcaoAcao() As String
        Dim strSQL As String = ""

        For Each ltblrView In ListBoxAcao.Items
            If ltblrView("Selecionado") = 1 Then
                strSQL = ltblrView("Acao")
                ' The exact text "and TouchObservacao.Acao = 0/1" matters, because
                ' CalcularValorTotal and the count queries remove it by plain string replacement.
                If strSQL <> "" Then
                    strSQL = "and TouchObservacao.Acao = " & ltblrView("Acao")
                End If
                Exit For
            End If
        Next

        Return strSQL

    End Function

    Public Function RetornaOpcaoComposicaoSabores() As String
        Dim strSQL As String = ""

        For Each ltblrView In ListBoxComposicao.Items
            If ltblrView("Selecionado") = 1 Then
                strSQL = ltblrView("Composicao")
                If strSQL <> "" Then
                    strSQL = "and isnull(TouchObservacao.Tipo, 0) = 1 and Isnull(ComandaItemObservacao.Qtde, 0) > 0 "
                End If
                Exit For
            End If
        Next

        Return strSQL

    End Function

    ''' <summary>
    ''' Same selection rule, but in summary mode only type-0 options that already have a
    ''' ComandaItemObservacao row are kept.
    ''' </summary>
    Public Function RetornaOpcaoComposicaoAdicionais() As String
        Dim strSQL As String = ""

        For Each ltblrView In ListBoxComposicao.Items
            If ltblrView("Selecionado") = 1 Then
                strSQL = ltblrView("Composicao")
                If strSQL <> "" Then
                    strSQL = "and isnull(TouchObservacao.Tipo, 0) = 0 and isnull(ComandaItemObservacao.ObservacaoCodigo,0) <> 0 "
                End If
                Exit For
            End If
        Next

        Return strSQL

    End Function

    ''' <summary>
    ''' Summary mode for the second add-on list, keeping type-2 options that already have a recorded
    ''' row.
    ''' </summary>
    Public Function RetornaOpcaoComposicaoAdicionaisII() As String
        Dim strSQL As String = ""

        For Each ltblrView In ListBoxComposicao.Items
            If ltblrView("Selecionado") = 1 Then
                strSQL = ltblrView("Composicao")
                If strSQL <> "" Then
                    strSQL = "AND ISNULL(TouchObservacao.Tipo, 0) = 2 and isnull(ComandaItemObservacao.ObservacaoCodigo,0) <> 0 "
                End If
                Exit For
            End If
        Next

        Return strSQL

    End Function

    Public Sub CarregaComposicao()
        Dim ltblI As New Recordset
        glSQL2 = "Select * From (select 1 as Selecionado, '' as Composicao, 'Todos' as Nome Union " & _
                               "select 0 as Selecionado, '0' as Composicao, 'Resumo' as Nome) T"
        ltblI.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ListBoxComposicao.ItemsSource = ltblI.DataTable.DefaultView
    End Sub


    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdOK.Click
        BotaoOK()
    End Sub

    ''' <summary>
    ''' Called by the OK button and by Escape. The note is written before Close, so text typed in
    ''' txtObservacao is saved on either path.
    ''' </summary>
    Public Sub BotaoOK()
        If fTamanhoMAX > fQtdeSabores Then
            If ExibeMensagem("Falta adicionar " & fTamanhoMAX - fQtdeSabores & " parte(s) de " & fTamanhoMAX & vbNewLine & "Fechar mesmo assim?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
            End If
        End If

        If VerificaQuantidadeMinipaPorCategoria(pbProduto) = False Then
        End If

        GravaObservacao()
        Me.Close()
    End Sub

    ''' <summary>
    ''' For each category holding at least one option linked to the product, counts the
    ''' ComandaItemObservacao rows of this line whose option belongs to that category, and compares
    ''' that row count with QtdeMin. The first category below its minimum shows a message and ends
    ''' the loop. With no categories the result stays True. Example: QtdeMin 2 with one recorded row
    ''' gives 1 &lt; 2, so the result is False.
    ''' </summary>
    Public Function VerificaQuantidadeMinipaPorCategoria(ByVal byProduto As Double) As Boolean
        Dim ltblCategoria As New Recordset
        Dim ltblQtde As New Recordset
        Dim lstr As String
        Dim lOk As Boolean

        lOk = True

        lstr = "select TouchAdicionalCategoria.Codigo, TouchAdicionalCategoria.Nome, TouchAdicionalCategoria.QtdeMin "
        lstr += "from TouchAdicionalCategoria "
        lstr += "Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = TouchAdicionalCategoria.Codigo "
        lstr += "Inner JOIN TouchObservacao ON TouchObservacao.Codigo = TouchAdicionalCategoriaItem.Adicional "
        lstr += "INNER JOIN TouchObservacaoProduto ON TouchObservacaoProduto.ObservacaoCodigo = TouchObservacao.Codigo "
        lstr += "WHERE TouchObservacaoProduto.Produto = " & byProduto & " "
        ' Grouping by category fields turns the one row per matching option into a single row per
        ' category.
        lstr += "Group By TouchAdicionalCategoria.Codigo, TouchAdicionalCategoria.Nome, TouchAdicionalCategoria.Ordem, TouchAdicionalCategoria.Quantidade, TouchAdicionalCategoria.QtdeMin "
        lstr += "order by TouchAdicionalCategoria.Codigo "
        ltblCategoria.OpenService(lstr, "TouchAdicionalCategoria", "GERAL", False, True, 0)

        If ltblCategoria.EOF = False Then
            While ltblCategoria.EOF = False

                ' This counts rows, not the sum of Qtde, so a flavor recorded with Qtde 3 counts
                ' once.
                lstr = "SELECT Count(ComandaItemObservacao.ObservacaoCodigo) as QtdeOpcionaisDaCategoriaAdicionados "
                lstr += "FROM Comanda "
                lstr += "INNER JOIN ComandaItemObservacao ON ComandaItemObservacao.ControleComanda = Comanda.Controle "
                lstr += "INNER JOIN TouchAdicionalCategoriaItem ON TouchAdicionalCategoriaItem.Adicional = ComandaItemObservacao.ObservacaoCodigo "
                lstr += "INNER JOIN TouchAdicionalCategoria ON TouchAdicionalCategoria.Codigo = TouchAdicionalCategoriaItem.Categoria "
                lstr += "WHERE Comanda.Controle = " & pbComandaControle & " "
                lstr += "AND TouchAdicionalCategoria.Codigo = " & ltblCategoria.Fields("Codigo")

                ltblQtde.OpenService(lstr, "Comanda", "GERAL", False, True, 0)

                If ltblQtde.EOF = False Then
                    ' A QtdeMin of zero always passes, because the count cannot be negative.
                    If ltblQtde.Fields("QtdeOpcionaisDaCategoriaAdicionados") < ltblCategoria.Fields("QtdeMin") Then
                        lOk = False
                    End If
                Else
                    lOk = False
                End If

                If lOk = False Then
                    ExibeMensagem("Mínimo permitido para a Categoria (" & ltblCategoria.Fields("Nome") & ") é " & ltblCategoria.Fields("QtdeMin") & " !", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)

                    Exit While
                End If

                ltblCategoria.MoveNext()


            End While

        End If

        Return lOk

    End Function

    ''' <summary>
    ''' Maps the selected tab to the TouchObservacao.Tipo code it lists (1 flavors, 0 add-ons, 2
    ''' otherwise). As side effects it sets fTab and fCategoria, which CarregarLists relies on to
    ''' return to the visible tab.
    ''' </summary>
    Public Function RetornaTipoTouchObservacao() As Integer

        If tabItemSabores.IsSelected = True Then
            fTab = 0
            fCategoria = fCategoriaSabor
            Return 1  'Sabores
        ElseIf tabItemAdicionais.IsSelected = True Then
            fTab = 1
            fCategoria = fCategoriaAdicional
            Return 0 'Adicionais
        Else
            fTab = 2
            fCategoria = fCategoriaAdicional2
            Return 2 'Adicionais
        End If

    End Function

    ''' <summary>
    ''' Loads the add-on list and refreshes the header, the size limit, the add and remove counters
    ''' and the total. The first query, filtered to type 0, is bound to ListBoxAdicionais. The
    ''' second, not filtered by type, is kept in fSqlCalcularTotal and is the base for the count
    ''' query.
    ''' </summary>
    Public Sub CarregaAdicionais(ByVal byLoadMostrarTudo As Boolean)
        Dim ltblAdicional As New Recordset
        Dim ltblAuxiliar As New Recordset
        Dim ltblCategoriaItem As New Recordset
        Dim lAux As String = RetornaOpcaoComposicaoAdicionais()
        ' In summary mode MontaSelectCarregaAdicionais leaves out the category join, so recorded
        ' options from every category appear.
        Dim lResumo As Boolean = IIf(lAux <> "", True, False)

        '---- NOVA TELA DE ADICIONAIS ---
        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 0, True, lResumo)

        ltblAdicional.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ListBoxAdicionais.ItemsSource = ltblAdicional.DataTable.DefaultView

        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 0, False, lResumo)
        fSqlCalcularTotal = glSQL2
        ltblAuxiliar.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ' Counters are zeroed before the count loop so a reload never adds on top of earlier
        ' values.
        fQtdeMaxAdicionarObs = 0
        fQtdeMaxRemoverObs = 0
        If ltblAuxiliar.EOF = False Then
            ltblAuxiliar.MoveFirst()

            ' Quantidade is the unpaid quantity (Quantidade - QuantidadePaga). Example: 2 units at
            ' 10.50 give 21, shown as "2 x product (R$21.00)"; the format keeps between two and
            ' four decimals.
            Dim DecValItemTotal As Decimal = ltblAuxiliar.Fields("Quantidade") * ltblAuxiliar.Fields("ValorUnitario")
            Dim lstrCombo As String
            ' Combo is "COMBO: description" for a line tied to a combo and "" otherwise; when
            ' present it is shown on its own line above the product text.
            If ltblAuxiliar.Fields("Combo") <> "" Then
                lstrCombo = ltblAuxiliar.Fields("Combo") & vbNewLine
            Else
                lstrCombo = ""
            End If
            txtValorUnitario.Text = lstrCombo & Format(ltblAuxiliar.Fields("Quantidade"), "#,###,##0.##") & " x " & ltblAuxiliar.Fields("NomeProduto") & " (R$" & Format(DecValItemTotal, "#,###,##0.00##") & ")"
            fTamanhoMAX = ltblAuxiliar.Fields("Tamanho")

            ' Join text that limits the count query to options of fCategoria; it ends with WHERE
            ' because it takes the place of the query's own WHERE.
            Dim lAdicional As String = " Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = " & fCategoria & " AND TouchObservacao.Codigo = TouchAdicionalCategoriaItem.Adicional WHERE "

            ' The action filters are removed so add and remove options are both counted. Then
            ' "WHERE " becomes "WHERE TouchObservacao.Tipo IN (0, 2) AND ", and that single WHERE
            ' is replaced by the join text. The order matters: the type condition must be in place
            ' before the join text takes over the WHERE keyword.
            ltblCategoriaItem.OpenService(glSQL2.Replace("and TouchObservacao.Acao = 0", "").Replace("and TouchObservacao.Acao = 1", "").Replace("WHERE ", "WHERE TouchObservacao.Tipo IN (0, 2) AND ").Replace("WHERE", lAdicional), "Comanda", "GERAL", False, True, 0)
            If ltblCategoriaItem.EOF = False Then
                While ltblCategoriaItem.EOF = False
                    ' Only rows already recorded for this comanda line add their Qtde, add
                    ' options to the add count and remove options to the remove count.
                    ' Example: two chosen extras with Qtde 1 each give a count of 2, which
                    ' GravaItemAdicional compares with glMaxAdicionarObsAUX.
                    If ltblCategoriaItem.fields("TemAdicional") = 1 Then
                        If ltblCategoriaItem.fields("Qtde") > 0 And ltblCategoriaItem.fields("Acao") = 0 Then
                            fQtdeMaxAdicionarObs += ltblCategoriaItem.fields("Qtde")
                        ElseIf ltblCategoriaItem.fields("Qtde") > 0 Then
                            fQtdeMaxRemoverObs += ltblCategoriaItem.fields("Qtde")
                        End If
                    End If
                    ltblCategoriaItem.MoveNext()
                End While

            End If

            ' fValorDoItem must hold the new base value before CalcularValorTotal runs, because
            ' the total adds it at the end.
            fValorDoItem = DecValItemTotal
            CalcularValorTotal()
        Else
            fQtdeMaxAdicionarObs = 0
            fQtdeMaxRemoverObs = 0
        End If
    End Sub

    ''' <summary>
    ''' Same flow as CarregaAdicionais for the type-2 list, except that the counted quantities go
    ''' into fQtdeAdicionalII.
    ''' </summary>
    Public Sub CarregaAdicionaisII(ByVal byLoadMostrarTudo As Boolean)
        Dim ltblAdicional As New Recordset
        Dim ltblAuxiliar As New Recordset
        Dim ltblCategoriaItem As New Recordset
        Dim lAux As String = RetornaOpcaoComposicaoAdicionaisII()
        Dim lResumo As Boolean = IIf(lAux <> "", True, False)

        '---- NOVA TELA DE ADICIONAIS ---
        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 2, True, lResumo)

        ltblAdicional.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)

        ' RowNumber is rewritten as 0, 1, 2 in result order so each row's RowNumber equals its
        ' index in the ListBox. The row buttons copy it into fPositionAdicionalII for GetItemAt.
        ' lRowNumber starts at the Integer default of 0.
        Dim lRowNumber As Integer
        While ltblAdicional.EOF = False
            ltblAdicional.Fields("RowNumber") = lRowNumber
            lRowNumber += 1
            ltblAdicional.MoveNext()
        End While
        ' The view is bound only after numbering, so the bound rows already carry their indexes.
        ListBoxAdicionais2.ItemsSource = ltblAdicional.DataTable.DefaultView

        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 2, False, lResumo)

        fSqlCalcularTotal = glSQL2
        ltblAuxiliar.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ' Reset before the loop so the total reflects only the rows now in the database.
        fQtdeAdicionalII = 0

        If ltblAuxiliar.EOF = False Then
            ltblAuxiliar.MoveFirst()

            Dim DecValItemTotal As Decimal = ltblAuxiliar.Fields("Quantidade") * ltblAuxiliar.Fields("ValorUnitario")
            Dim lstrCombo As String
            If ltblAuxiliar.Fields("Combo") <> "" Then
                lstrCombo = ltblAuxiliar.Fields("Combo") & vbNewLine
            Else
                lstrCombo = ""
            End If
            txtValorUnitario.Text = lstrCombo & Format(ltblAuxiliar.Fields("Quantidade"), "#,###,##0.##") & " x " & ltblAuxiliar.Fields("NomeProduto") & " (R$" & Format(DecValItemTotal, "#,###,##0.00##") & ")"
            fTamanhoMAX = ltblAuxiliar.Fields("Tamanho")

            Dim lAdicional As String = " Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = " & fCategoria & " AND TouchObservacao.Codigo = TouchAdicionalCategoriaItem.Adicional WHERE "

            ltblCategoriaItem.OpenService(glSQL2.Replace("and TouchObservacao.Acao = 0", "").Replace("and TouchObservacao.Acao = 1", "").Replace("WHERE ", "WHERE TouchObservacao.Tipo IN (0, 2) AND ").Replace("WHERE", lAdicional), "Comanda", "GERAL", False, True, 0)
            If ltblCategoriaItem.EOF = False Then
                While ltblCategoriaItem.EOF = False
                    ' The count query keeps types 0 and 2, so recorded type-0 options of the same
                    ' category add to this total too. Example: options with Qtde 2 and 1 give 3.
                    If ltblCategoriaItem.fields("TemAdicional") = 1 Then
                        If ltblCategoriaItem.fields("Qtde") > 0 Then
                            fQtdeAdicionalII += ltblCategoriaItem.fields("Qtde")
                        End If
                    End If
                    ltblCategoriaItem.MoveNext()
                End While

            End If

            fValorDoItem = DecValItemTotal
            CalcularValorTotal()
        Else
            fQtdeMaxAdicionarObs = 0
            fQtdeMaxRemoverObs = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads the flavor list, updates the header and fQtdeSabores, then recalculates the total. The
    ''' flavor count is not limited by category.
    ''' </summary>
    Public Sub CarregaSabores(ByVal byLoadMostrarTudo As Boolean)
        Dim ltblAuxiliar As New Recordset
        Dim ltblCategoriaItem As New Recordset

        Dim lAux As String = RetornaOpcaoComposicaoSabores()
        Dim lResumo As Boolean = IIf(lAux <> "", True, False)

        ' A new Recordset is created each time, so the list is bound to a fresh DataTable and any
        ' earlier edits held in memory are dropped.
        fTblListViewSabores = New Recordset

        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 1, True, lResumo)

        fTblListViewSabores.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)

        ' Same 0-based numbering as in CarregaAdicionaisII, so fPositionSabores matches the
        ' ListBox index.
        Dim lRowNumber As Integer
        While fTblListViewSabores.EOF = False
            fTblListViewSabores.Fields("RowNumber") = lRowNumber
            lRowNumber += 1
            fTblListViewSabores.MoveNext()
        End While
        ListBoxSabores.ItemsSource = fTblListViewSabores.DataTable.DefaultView


        glSQL2 = MontaSelectCarregaAdicionais(byLoadMostrarTudo, RetornaOpcaoAcao() & lAux, 1, False, lResumo)

        fSqlCalcularTotal = glSQL2
        ltblAuxiliar.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ' Reset so the sum below reflects only the flavors now recorded for the line.
        fQtdeSabores = 0
        If ltblAuxiliar.EOF = False Then
            ltblAuxiliar.MoveFirst()

            Dim DecValItemTotal As Decimal = ltblAuxiliar.Fields("Quantidade") * ltblAuxiliar.Fields("ValorUnitario")

            Dim lstrCombo As String
            If ltblAuxiliar.Fields("Combo") <> "" Then
                lstrCombo = ltblAuxiliar.Fields("Combo") & vbNewLine
            Else
                lstrCombo = ""
            End If

            txtValorUnitario.Text = lstrCombo & Format(ltblAuxiliar.Fields("Quantidade"), "#,###,##0.##") & " x " & ltblAuxiliar.Fields("NomeProduto") & " (R$" & Format(DecValItemTotal, "#,###,##0.00##") & ")"

            fTamanhoMAX = ltblAuxiliar.Fields("Tamanho")

            ' Unlike the add-on loads, no category join is added, so every recorded flavor of the
            ' line counts toward the size. Example: two flavors with Qtde 1 on a size-2 product
            ' give fQtdeSabores 2, shown as "2/2".
            ltblCategoriaItem.OpenService(glSQL2.Replace("and TouchObservacao.Acao = 0", "").Replace("and TouchObservacao.Acao = 1", "").Replace("WHERE ", "WHERE TouchObservacao.Tipo = 1 AND "), "Comanda", "GERAL", False, True, 0)
            If ltblCategoriaItem.EOF = False Then
                While ltblCategoriaItem.EOF = False
                    ' Options with no recorded row get Qtde 0 through Isnull and are skipped.
                    If ltblCategoriaItem.fields("Qtde") > 0 Then
                        fQtdeSabores += ltblCategoriaItem.fields("Qtde")
                    End If
                    ltblCategoriaItem.MoveNext()
                End While

            End If

            fValorDoItem = DecValItemTotal
            CalcularValorTotal()
        Else
            fQtdeMaxAdicionarObs = 0
            fQtdeMaxRemoverObs = 0
        End If
    End Sub

    ''' <summary>
    ''' Reruns the last load's type-independent query with the action and composition filters
    ''' stripped, so the total covers every option of the line whatever the lists show. It adds
    ''' Quantidade × Valor × Qtde for each chosen row, then adds the base value. Example: base 21,
    ''' quantity 2, one extra at 3.00 with Qtde 1, one flavor at 1.50 with Qtde 2: 6 + 6 + 21 = 33.
    ''' </summary>
    Public Sub CalcularValorTotal()
        Dim ltblAuxiliar As New Recordset

        ltblAuxiliar.OpenService(fSqlCalcularTotal.Replace("and TouchObservacao.Acao = 0", "").Replace("and TouchObservacao.Acao = 1", "").Replace("and isnull(TouchObservacao.Tipo, 0) = 0 and isnull(ComandaItemObservacao.ObservacaoCodigo,0) <> 0", "").Replace("and isnull(TouchObservacao.Tipo, 0) = 1 and Isnull(ComandaItemObservacao.Qtde, 0) > 0", ""), "Comanda", "GERAL", False, True, 0)

        Dim lValorTotal As Decimal

        ' When the query returns no rows, lValorTotal keeps its Decimal default of 0 and the
        ' header shows a total of 0 without the base value.
        If ltblAuxiliar.EOF = False Then


            lValorTotal = 0
            While ltblAuxiliar.EOF = False
                ' A row counts when an option row exists or its Qtde is positive; a row with Qtde
                ' 0 adds nothing because Qtde multiplies the product.
                If ltblAuxiliar.Fields("TemAdicional") = 1 Or ltblAuxiliar.Fields("Qtde") > 0 Then
                    lValorTotal += (ltblAuxiliar.Fields("Quantidade") * ltblAuxiliar.Fields("Valor")) * ltblAuxiliar.Fields("Qtde")
                End If
                ltblAuxiliar.MoveNext()
            End While

            lValorTotal += fValorDoItem
            ltblAuxiliar.MoveFirst()

            AtualizaTamanho()
        End If

        txtValorTotal.Text = "Total: R$ " & Format(lValorTotal, "#,###,##0.00##")

    End Sub

    ''' <summary>
    ''' Shows recorded flavor parts against the product's maximum, for example "1/2".
    ''' </summary>
    Public Sub AtualizaTamanho()
        txtTamanho.Text = fQtdeSabores & "/" & fTamanhoMAX
    End Sub

    ''' <summary>
    ''' Builds one SELECT of the order line joined with each active option linked to its product. A
    ''' LEFT JOIN to ComandaItemObservacao tells whether an option is recorded (TemAdicional) and
    ''' how many (Qtde). The result is also left in the global glSQL2. byFiltro is appended after
    ''' the WHERE condition and must begin with "and" or be empty.
    ''' </summary>
    Public Function MontaSelectCarregaAdicionais(ByVal byLoadMostrarTudo As Boolean, ByVal byFiltro As String, ByVal byTipo As Integer, ByVal byFiltrarListTipo As Boolean, ByVal byResumo As Boolean) As String
        Dim strOrderBy As String = ""
        Dim strOrderByAdd As String = ""

        ' Valor rule: if the combo sums flavor and add-on prices, the option's Valor is used.
        ' Otherwise a line inside a combo gets 0, and a line outside any combo gets the option's
        ' Valor.
        glSQL2 = "Select Produto.Medida as Tamanho, Comanda.Controle, Comanda.ValorUnitario, Produto.Nome as NomeProduto, Comanda.Comanda, Comanda.Produto, Comanda.Quantidade - Comanda.QuantidadePaga as Quantidade, TouchObservacao.Codigo as ObservacaoCodigo, TouchObservacao.Nome As Adicional, Case Isnull(TouchObservacao.Descricao, '') when '' then '' else CHAR(13)+CHAR(10) + TouchObservacao.Descricao END as AdicionalDescricao, case when Isnull(ComandaCombo.SomarValorSaborAdicionalNoCombo, 0) > 0 then (Convert(Money, TouchObservacao.Valor)) else (case IsNull(ComandaCombo.Descricao, '') when '' then Convert(Money, TouchObservacao.Valor) else 0 end) end as Valor, Case isnull(ComandaItemObservacao.ObservacaoCodigo,0) When 0 Then 0 Else 1 End As TemAdicional "
        ' The Acao and Tipo columns collapse any nonzero code to 1, so type-2 rows read Tipo 1 in
        ' the result even though the filters use the raw column.
        glSQL2 += ", Case isnull(TouchObservacao.Acao, 0) When 0 Then 0 Else 1 End As Acao, Case isnull(TouchObservacao.Tipo, 0) When 0 Then 0 Else 1 End As Tipo, case IsNull(ComandaCombo.Descricao, '') when '' then '' else 'COMBO: ' + IsNull(ComandaCombo.Descricao, '') END as Combo "

        ' Paths of two images from the shared image array are embedded as literal columns DOWN and
        ' UP for the row template. RowNumber is a 0 placeholder that callers renumber.
        glSQL2 += ", Convert(int, Isnull(ComandaItemObservacao.Qtde, 0)) as Qtde, 0 as RowNumber, '" & pbVetImagensTelaPrincipal(63).ImageSource.UriSource.LocalPath & "' as DOWN, '" & pbVetImagensTelaPrincipal(64).ImageSource.UriSource.LocalPath & "' as UP, "

        ' CorSelecionado is light gray for a nonzero-type row with Qtde above zero, or for a
        ' type-0 row that has a recorded option, and transparent otherwise. These are the colors
        ' the click handlers also paint.
        glSQL2 += "Case When ( (Case isnull(TouchObservacao.Tipo, 0) When 0 Then 0 Else 1 End) = 1 and Convert(int, Isnull(ComandaItemObservacao.Qtde, 0)) > 0 ) Then '#FFD3D3D3' else "
        glSQL2 += "( Case When ((Case isnull(TouchObservacao.Tipo, 0) When 0 Then 0 Else 1 End) = 0 and (Case isnull(ComandaItemObservacao.ObservacaoCodigo,0) When 0 Then 0 Else 1 End) = 1 ) Then '#FFD3D3D3' else '#00FFFFFF' END) "
        glSQL2 += "END AS CorSelecionado "

        glSQL2 += "From Comanda "
        glSQL2 += "Left Join Produto on Produto.Codigo = Comanda.Produto "

        '----- INICIO verificacao 

        glSQL2 += "Left Join TouchObservacaoProduto on TouchObservacaoProduto.Produto = Comanda.Produto "
        ' This INNER JOIN follows a LEFT JOIN, so a line whose product has no active linked
        ' options returns no rows at all.
        glSQL2 += "Inner Join TouchObservacao on TouchObservacao.Codigo = TouchObservacaoProduto.ObservacaoCodigo AND ISNULL(TouchObservacao.Inativo, 0) = 0 "

        If byFiltrarListTipo = True Then
            ' Appended to the ON clause of the TouchObservacao join, so it restricts the joined
            ' options rather than the WHERE clause.
            glSQL2 += "and TouchObservacao.Tipo = " & byTipo & " "
            If byResumo = False Then
                ' The category join is used only when a category is chosen and the list is not in
                ' summary mode.
                If fCategoria > 0 Then
                    glSQL2 += "Inner Join TouchAdicionalCategoria on TouchAdicionalCategoria.Codigo = " & fCategoria & " "
                    glSQL2 += "Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = TouchAdicionalCategoria.Codigo and TouchAdicionalCategoriaItem.Adicional = TouchObservacao.Codigo "
                    strOrderBy = " ORDER BY TouchAdicionalCategoriaItem.Ordem, TouchObservacao.Nome "
                    strOrderByAdd = ", TouchAdicionalCategoriaItem.Ordem "
                End If
            End If
        Else
            ' For the type-independent query the category join is added only when
            ' byLoadMostrarTudo is True; every caller in this window passes False.
            If byLoadMostrarTudo = True Then
                If fCategoria > 0 Then
                    glSQL2 += "Inner Join TouchAdicionalCategoria on TouchAdicionalCategoria.Codigo = " & fCategoria & " "
                    glSQL2 += "Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = TouchAdicionalCategoria.Codigo and TouchAdicionalCategoriaItem.Adicional = TouchObservacao.Codigo "
                    strOrderBy = " ORDER BY TouchAdicionalCategoriaItem.Ordem, TouchObservacao.Nome "
                    strOrderByAdd = ", TouchAdicionalCategoriaItem.Ordem "
                End If
            End If
        End If

        '----- FIM verificacao

        glSQL2 += "Left Join ComandaItemObservacao On ComandaItemObservacao.ControleComanda = Comanda.Controle And ComandaItemObservacao.ObservacaoCodigo = TouchObservacaoProduto.ObservacaoCodigo "
        ' Both joins are LEFT, so options without a recorded row and lines without a combo still
        ' appear.
        glSQL2 += "Left Join ComandaCombo On ComandaCombo.ProdutoVinculado = Comanda.ProdutoCombo "
        glSQL2 += "WHERE Comanda.Controle = " & pbComandaControle & " "
        glSQL2 += byFiltro & " "
        ' The grouping collapses duplicate rows that the joins can produce for the same option.
        glSQL2 += "group by Comanda.Controle, Comanda.ValorUnitario, Produto.Nome, Comanda.Comanda, Comanda.Produto, Comanda.Quantidade - Comanda.QuantidadePaga, TouchObservacao.Codigo, TouchObservacao.Nome, TouchObservacao.Descricao, Convert(Money, TouchObservacao.Valor), Case isnull(ComandaItemObservacao.ObservacaoCodigo,0) When 0 Then 0 Else 1 End , Case isnull(TouchObservacao.Acao, 0) When 0 Then 0 Else 1 End, Case isnull(TouchObservacao.Tipo, 0) When 0 Then 0 Else 1 End, ComandaCombo.Descricao, ComandaCombo.SomarValorSaborAdicionalNoCombo, Produto.Medida, Convert(int, Isnull(ComandaItemObservacao.Qtde, 0)), (Case isnull(ComandaItemObservacao.ObservacaoCodigo,0) When 0 Then 0 Else 1 End) "
        ' With a category join, rows follow the category's item order and then name. The Ordem
        ' column is added to GROUP BY as well, since an ORDER BY column must be grouped.
        If strOrderBy <> "" Then
            glSQL2 += strOrderByAdd
            glSQL2 += strOrderBy
        Else
            glSQL2 += "Order By TouchObservacao.Nome "
        End If

        Return glSQL2
    End Function

    ''' <summary>
    ''' Toggles one add-on row in the database, then recalculates the total from the database.
    ''' </summary>
    Private Sub AdicionalButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        GravaItemAdicional(sender)
        CalcularValorTotal()
    End Sub

    ''' <summary>
    ''' Loads the line's current note into the text box; when no row matches, the box keeps its
    ''' text.
    ''' </summary>
    Sub CarregaObservacao()
        Dim ltblObs As New Recordset

        glSQL1 = "Select Observacao from comanda where controle = " & pbComandaControle
        ltblObs.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        If ltblObs.EOF = False Then
            txtObservacao.Text = ltblObs.Fields("Observacao")
        End If
    End Sub

    Sub GravaObservacao()
        ' Single quotes are doubled so the note stays inside the SQL string literal.
        ExecuteService("Update Comanda Set Observacao = '" & txtObservacao.Text.Replace("'", "''") & "' where Controle = " & pbComandaControle, "GERAL", Guid.NewGuid(), False, True)
    End Sub

    ''' <summary>
    ''' Moves one type-2 option up (byAcao 1) or down (byAcao 0) by one unit. The new running total
    ''' is checked against the add or remove limit first, and a refusal shows a message and returns
    ''' False with nothing written. Otherwise the row quantity from the row's text box is stepped,
    ''' and the row is deleted, updated or inserted.
    ''' </summary>
    Private Function GravaItemAdicionalII(ByVal byObjeto As Object, ByVal byAcao As Byte) As Boolean
        Dim tbl As New Recordset
        Dim tblCIObservacao As New Recordset
        Dim dcm As Decimal = fQtdeAdicionalII

        ' dcm starts as the running total and becomes the projected total used only for the limit
        ' check. Example: total 3 with limit "3" and an increase gives 4 > 3, so the change is
        ' refused.
        If byAcao = 0 Then
            'Remoção
            If dcm < 0 Then
                dcm = 0
            Else
                dcm -= 1
            End If
        Else
            'Inclusão
            If dcm > fQtdeAdicionalII Then
                dcm = fQtdeAdicionalII
            Else
                dcm += 1
            End If
        End If

        ' The Acao of the bound row decides which limit applies; a limit of 0 or an empty one
        ' leaves the change unlimited.
        If byObjeto.datacontext("Acao") = 0 Then
            If Convert.ToDouble(dcm) > Val(glMaxAdicionarObsAUX) And Val(glMaxAdicionarObsAUX) > 0 Then
                ExibeMensagem("Adicionais do item:" & vbNewLine & vbNewLine & "Permitido Adicionar no Máximo " & glMaxAdicionarObsAUX, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                Return False
            End If
        Else
            If Convert.ToDouble(dcm) > Val(glMaxRemoverObsAUX) And Val(glMaxRemoverObsAUX) > 0 Then
                ExibeMensagem("Adicionais do item" & vbNewLine & vbNewLine & "Permitido Remover no Máximo " & glMaxRemoverObsAUX, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                Return False
            End If
        End If

        ' The quantity text box is found by name inside the DockPanel that holds the clicked
        ' button in the row template.
        Dim dockpnl As DockPanel = Return_Parent_DockPanel_SenderIsButton(byObjeto)
        Dim txtQtdeAdicionalII As TextBox = dockpnl.FindName("txtQtdeAdicionalII")

        ' From here dcm is the quantity of this single row. Both running counters move by one
        ' whatever the row's Acao.
        If byAcao = 0 Then
            'Remoção
            dcm = CDec(txtQtdeAdicionalII.Text) - 1
            fQtdeAdicionalII -= 1
            fQtdeMaxAdicionarObs -= 1
        Else
            'Inclusão
            dcm = CDec(txtQtdeAdicionalII.Text) + 1
            fQtdeAdicionalII += 1
            fQtdeMaxAdicionarObs += 1
        End If

        txtQtdeAdicionalII.Text = Convert.ToInt32(dcm)

        ' Reaching zero deletes the row, so no row with Qtde 0 is kept for the line.
        If dcm <= 0 Then
            'Remove
            ExclusaoService("ComandaItemObservacao", "where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo"), "GERAL")
        Else
            'GRAVA
            tbl.Clear()
            tbl.Add("Controle", "@Controle", Recordset.TP.OUT)
            tbl.Add("ControleComanda", pbComandaControle, Recordset.TP.IN)
            tbl.Add("ObservacaoCodigo", byObjeto.datacontext("ObservacaoCodigo"), Recordset.TP.IN)
            tbl.Add("ValorSomSub", byObjeto.datacontext("Valor"), Recordset.TP.IN)
            tbl.Add("Tipo", 2, Recordset.TP.IN)
            tbl.Add("Qtde", dcm, Recordset.TP.IN)
            glCommander.AtribuirDataOperador(tbl)

            ' A row that already exists is updated in place; the parameter set built above is used
            ' only when a new row must be inserted.
            glSQL1 = "select * from ComandaItemObservacao where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo")
            tblCIObservacao.OpenService(glSQL1, "ComandaItemObservacao", "GERAL", False, True, 0)

            If tblCIObservacao.EOF = False Then

                ExecuteService("Update ComandaItemObservacao Set Qtde = " & dcm & " where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo"), "GERAL", Guid.NewGuid(), False, True)

            Else
                ExecuteServiceID(String.Format("INSERT INTO ComandaItemObservacao {0}", tbl.Insert(False)), "GERAL", Guid.NewGuid(), False, True)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Toggles one type-0 option for the line: with no existing row it inserts one with Qtde 1
    ''' after the limit check; otherwise it deletes the row. Counters, the CheckBox named
    ''' chkAdicional and the button background follow the outcome. An empty limit string skips the
    ''' check.
    ''' </summary>
    Sub GravaItemAdicional(ByVal byObjeto As Object)
        Dim tbl As New Recordset
        Dim tblCIObservacao As New Recordset
        Dim lAdicional As Button = byObjeto

        ' se não encontrou adicional, adiciona
        glSQL1 = "select * from ComandaItemObservacao where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo")
        tblCIObservacao.OpenService(glSQL1, "ComandaItemObservacao", "GERAL", False, True, 0)

        If tblCIObservacao.EOF = True Then

            If byObjeto.datacontext("Acao") = 0 Then

                If glMaxAdicionarObsAUX <> "" Then
                    Dim lControlesAdicionar As New Classes.ChildControls
                    ' The limit blocks only on the add-on tab and only when the recorded count
                    ' equals the limit exactly; VB compares the string limit numerically. Example:
                    ' limit "3" with three options recorded shows the message, unchecks the box
                    ' and writes nothing.
                    If tabItemAdicionais.IsSelected And glMaxAdicionarObsAUX = fQtdeMaxAdicionarObs And fQtdeMaxAdicionarObs > 0 Then
                        ExibeMensagem("Adicionais do item:" & vbNewLine & vbNewLine & "Permitido Adicionar no Máximo " & glMaxAdicionarObsAUX, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                        ' The CheckBox is looked up by name among the controls GetChildren returns
                        ' for the clicked button.
                        For Each lcontrole As Object In lControlesAdicionar.GetChildren(byObjeto, 1)
                            If TypeOf lcontrole Is System.Windows.Controls.CheckBox Then
                                Dim lchkbx As System.Windows.Controls.CheckBox
                                lchkbx = lcontrole
                                If lchkbx.Name = "chkAdicional" Then lchkbx.IsChecked = False
                            End If
                        Next
                        Exit Sub
                    Else
                        For Each lcontrole As Object In lControlesAdicionar.GetChildren(byObjeto, 1)
                            If TypeOf lcontrole Is System.Windows.Controls.CheckBox Then
                                Dim lchkbx As System.Windows.Controls.CheckBox
                                lchkbx = lcontrole
                                If lchkbx.Name = "chkAdicional" Then lchkbx.IsChecked = True
                            End If
                        Next
                    End If
                    ' Both counters grow, so a type-0 add also counts toward the second list's
                    ' running total.
                    fQtdeMaxAdicionarObs += 1
                    fQtdeAdicionalII += 1
                End If
            Else
                If glMaxRemoverObsAUX <> "" Then
                    ' There is no above-zero guard here. The "-1" set on a category click does not
                    ' match a count of zero or more, so removals stay unlimited in that case.
                    If tabItemAdicionais.IsSelected And glMaxRemoverObsAUX = fQtdeMaxRemoverObs Then
                        ExibeMensagem("Adicionais do item" & vbNewLine & vbNewLine & "Permitido Remover no Máximo " & glMaxRemoverObsAUX, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                        Dim lControlesAdicionar As New Classes.ChildControls
                        For Each lcontrole As Object In lControlesAdicionar.GetChildren(byObjeto, 1)
                            If TypeOf lcontrole Is System.Windows.Controls.CheckBox Then
                                Dim lchkbx As System.Windows.Controls.CheckBox
                                lchkbx = lcontrole
                                If lchkbx.Name = "chkAdicional" Then lchkbx.IsChecked = False
                            End If
                        Next
                        Exit Sub
                    Else
                        fQtdeMaxRemoverObs += 1
                    End If
                End If
            End If
            'Adiciona
            tbl.Clear()
            tbl.Add("Controle", "@Controle", Recordset.TP.OUT)
            tbl.Add("ControleComanda", pbComandaControle, Recordset.TP.IN)
            tbl.Add("ObservacaoCodigo", byObjeto.datacontext("ObservacaoCodigo"), Recordset.TP.IN)

            tbl.Add("ValorSomSub", byObjeto.datacontext("Valor"), Recordset.TP.IN)
            ' Each type-0 option is a single row with quantity 1; its presence, not its quantity,
            ' marks it as chosen.
            tbl.Add("Tipo", 0, Recordset.TP.IN)
            tbl.Add("Qtde", 1, Recordset.TP.IN)
            glCommander.AtribuirDataOperador(tbl)
            ExecuteServiceID(String.Format("INSERT INTO ComandaItemObservacao {0}", tbl.Insert(False)), "GERAL", Guid.NewGuid(), False, True)
            ' Light gray matches the CorSelecionado color the list query gives to chosen rows, so
            ' a reload shows the same state.
            lAdicional.Background = Brushes.LightGray

        Else
            'Remove
            ExclusaoService("ComandaItemObservacao", "where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo"), "GERAL")
            ' The row's Acao decides which counter falls, mirroring how the counters grew on
            ' insert.
            If byObjeto.datacontext("Acao") = 0 Then
                fQtdeMaxAdicionarObs -= 1
                fQtdeAdicionalII -= 1
            Else
                fQtdeMaxRemoverObs -= 1
            End If
            Dim lControlesAdicionar As New Classes.ChildControls
            For Each lcontrole As Object In lControlesAdicionar.GetChildren(byObjeto, 1)
                If TypeOf lcontrole Is System.Windows.Controls.CheckBox Then
                    Dim lchkbx As System.Windows.Controls.CheckBox
                    lchkbx = lcontrole
                    If lchkbx.Name = "chkAdicional" Then lchkbx.IsChecked = False
                End If
            Next
            lAdicional.Background = Brushes.Transparent
        End If

    End Sub

    ''' <summary>
    ''' Steps a flavor's part count by one in the same way as GravaItemAdicionalII, checking the
    ''' product's size instead of the add and remove limits. Example: size 2 with two parts recorded
    ''' and an increase gives 3 &gt; 2, so "Máximo 2 sabores!" is shown and nothing is written.
    ''' </summary>
    Function GravaItemSabor(ByVal byObjeto As Object, ByVal byAcao As Byte) As Boolean
        Dim tbl As New Recordset
        Dim tblCIObservacao As New Recordset
        Dim dcm As Decimal = fQtdeSabores

        If byAcao = 0 Then
            'Remoção
            If dcm < 0 Then
                dcm = 0
            Else
                dcm -= 1
            End If
        Else
            'Inclusão
            If dcm > fQtdeSabores Then
                dcm = fQtdeSabores
            Else
                dcm += 1
            End If
        End If

        ' With fTamanhoMAX at 0 every increase is refused, since the projected total is at least
        ' 1.
        If dcm > fTamanhoMAX Then
            ExibeMensagem("Máximo " & fTamanhoMAX & " sabores!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Return False
        End If

        Dim dockpnl As DockPanel = Return_Parent_DockPanel_SenderIsButton(byObjeto)
        Dim txtQtdeSabor As TextBox = dockpnl.FindName("txtQtdeSabor")

        ' From here dcm is the quantity shown in this row's txtQtdeSabor, stepped by one, while
        ' fQtdeSabores keeps the line total in step.
        If byAcao = 0 Then
            'Remoção
            dcm = CDec(txtQtdeSabor.Text) - 1
            fQtdeSabores -= 1
        Else
            'Inclusão
            dcm = CDec(txtQtdeSabor.Text) + 1
            fQtdeSabores += 1
        End If

        txtQtdeSabor.Text = Convert.ToInt32(dcm)

        ' At zero the flavor row is deleted rather than stored with quantity 0.
        If dcm <= 0 Then
            'Remove
            ExclusaoService("ComandaItemObservacao", "where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo"), "GERAL")
        Else
            'GRAVA
            tbl.Clear()
            tbl.Add("Controle", "@Controle", Recordset.TP.OUT)
            tbl.Add("ControleComanda", pbComandaControle, Recordset.TP.IN)
            tbl.Add("ObservacaoCodigo", byObjeto.datacontext("ObservacaoCodigo"), Recordset.TP.IN)
            tbl.Add("ValorSomSub", byObjeto.datacontext("Valor"), Recordset.TP.IN)
            ' Tipo 1 marks the row as a flavor, the type the flavor queries filter on.
            tbl.Add("Tipo", 1, Recordset.TP.IN)
            tbl.Add("Qtde", dcm, Recordset.TP.IN)
            glCommander.AtribuirDataOperador(tbl)

            glSQL1 = "select * from ComandaItemObservacao where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo")
            tblCIObservacao.OpenService(glSQL1, "ComandaItemObservacao", "GERAL", False, True, 0)

            If tblCIObservacao.EOF = False Then

                ExecuteService("Update ComandaItemObservacao Set Qtde = " & dcm & " where ControleComanda = " & pbComandaControle & " and ObservacaoCodigo = " & byObjeto.datacontext("ObservacaoCodigo"), "GERAL", Guid.NewGuid(), False, True)

            Else
                ExecuteServiceID(String.Format("INSERT INTO ComandaItemObservacao {0}", tbl.Insert(False)), "GERAL", Guid.NewGuid(), False, True)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Places the caret at the end of the note and, when the setting is on, starts the Windows
    ''' on-screen keyboard. A start error is ignored through Resume Next and fOSK is still set.
    ''' </summary>
    Public Sub AbrirTecladoVirtual()
        txtObservacao.SelectionStart = Len(txtObservacao.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handler
            fOSK = True
        End If

        txtObservacao.Focus()
        Exit Sub
Err_Handler:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub
    ''' <summary>
    ''' Leaving the note box closes the keyboard and entering it opens the keyboard again.
    ''' </summary>
    Private Sub TxtObservacao_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtObservacao.LostFocus
        FecharTecladoVirtual()
    End Sub
    Private Sub TxtObservacao_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtObservacao.GotFocus
        AbrirTecladoVirtual()
    End Sub

    ''' <summary>
    ''' Escape follows the same path as OK, so the note is saved before closing.
    ''' </summary>
    Private Sub ItensAdicionais_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then BotaoOK()

    End Sub

    Private Sub CmdImprimir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Imprimir_Item_Comanda(pbComandaControle)
    End Sub

    ''' <summary>
    ''' Reloads the lists with the current filters, requiring a chosen category for the visible tab.
    ''' </summary>
    Private Sub ItemButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CarregarLists(False)
    End Sub

    ''' <summary>
    ''' With byComposicao True (a composition filter change) all three lists reload even without
    ''' categories. Otherwise the visible tab must have a category: a message is shown and that
    ''' tab's load is skipped, while the other tabs still load.
    ''' </summary>
    Public Sub CarregarLists(ByVal byComposicao As Boolean)

        ' fCategoria holds the visible tab's category as last set by RetornaTipoTouchObservacao or
        ' a category click; zero means none.
        If fCategoria <> 0 Or byComposicao = True Then
            If fCategoriaSabor = 0 And fTab = 0 And byComposicao = False Then
                ExibeMensagem("Selecione uma categoria!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Else
                ' Each load reads fCategoria inside MontaSelectCarregaAdicionais, so it is
                ' switched to that tab's category first. Afterwards it is set back to the
                ' visible tab's category.
                If fCategoriaSabor <> 0 Then
                    fCategoria = fCategoriaSabor
                    MarcaCategoria()
                End If
                CarregaSabores(False)
            End If

            If fCategoriaAdicional = 0 And fTab = 1 And byComposicao = False Then
                ExibeMensagem("Selecione uma categoria!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Else
                If fCategoriaAdicional <> 0 Then
                    fCategoria = fCategoriaAdicional
                End If
                CarregaAdicionais(False)
            End If

            If fCategoriaAdicional2 = 0 And fTab = 2 And byComposicao = False Then
                ExibeMensagem("Selecione uma categoria!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Else
                If fCategoriaAdicional2 <> 0 Then
                    fCategoria = fCategoriaAdicional2
                End If
                CarregaAdicionaisII(False)
            End If
            RetornaTipoTouchObservacao()
        Else
            ExibeMensagem("Selecione uma categoria!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
        End If

    End Sub

    ''' <summary>
    ''' Highlights the row of fCategoria in the category list by writing glFontFillColor into its
    ''' BackColor column; only the first matching row changes.
    ''' </summary>
    Public Sub MarcaCategoria()
        If fCategoria <= 0 Then Exit Sub

        If ListBoxCategoriaSabor.Items.Count > 0 Then
            Dim liCategoria As DataView = ListBoxCategoriaSabor.ItemsSource
            For Each drvLista As Object In liCategoria
                If drvLista("Codigo") = fCategoria Then
                    drvLista("BackColor") = glFontFillColor
                    Me.ListBoxCategoriaSabor.ItemsSource = liCategoria
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Hover highlight for a category item's border.
    ''' </summary>
    Public Sub MudaCorBackgroundListBoxItemOnEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim bord As Border = sender
        bord.Background = glFontFillColor
    End Sub
    ''' <summary>
    ''' On leave the border turns white unless it shows the same category name as the selected one,
    ''' which keeps the selection visible. Lookup errors for a missing name run are ignored.
    ''' </summary>
    Public Sub MudaCorBackgroundListBoxItemOnLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim bord As Border = sender
        Dim txt As TextBlock = bord.FindName("txtCategoria")

        If fToggleButton Is Nothing Then
            bord.Background = Brushes.White
        Else
            On Error Resume Next
            Dim lrun1 As Documents.Run = fTxtCategoria.FindName("txtNome")
            Dim lrun2 As Documents.Run = txt.FindName("txtNome")
            If lrun1.Text <> lrun2.Text Then
                bord.Background = Brushes.White
            End If
            On Error GoTo 0
        End If

    End Sub

    ''' <summary>
    ''' Paints the current fCategoria row white again; MenuCategoriaButton_Click calls it before
    ''' fCategoria changes so the old selection is cleared.
    ''' </summary>
    Public Sub ResetaCorItensCategoria()
        If ListBoxCategoriaSabor.Items.Count > 0 Then
            Dim liCategoria As DataView = ListBoxCategoriaSabor.ItemsSource
            For Each drvLista As Object In liCategoria
                If drvLista("Codigo") = fCategoria Then
                    drvLista("BackColor") = "#FFFFFF"
                    Me.ListBoxCategoriaSabor.ItemsSource = liCategoria
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Order matters here: the old highlight is cleared using the previous fCategoria, then the new
    ''' category is stored, recorded for the visible tab and labeled, and that tab's list reloads. A
    ''' Quantidade or QtdeMin of 0 hides its label; 1 gives "1 item" and 3 gives "3 itens".
    ''' </summary>
    Private Sub MenuCategoriaButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ResetaCorItensCategoria()
        fQtdeMaxDaCategoriaAdicional = 0
        If fToggleButton IsNot Nothing Then fToggleButton.Background = Brushes.White
        Dim byObjBtn As Button = sender
        fToggleButton = byObjBtn.FindName("bckBtnCategoria")
        fToggleButton.Background = glFontFillColor
        fTxtCategoria = fToggleButton.FindName("txtCategoria")

        fCategoria = sender.datacontext("Codigo")
        Dim lQtde = sender.datacontext("Quantidade")
        Dim lQtdeMin = sender.datacontext("QtdeMin")

        ' When categories carry quantities, the category's Quantidade becomes the add limit and
        ' the add count restarts at zero.
        If fTemQtdeDefinidaNaCategoria = True Then
            fQtdeMaxAdicionarObs = 0
            glMaxAdicionarObsAUX = lQtde
            glMaxRemoverObsAUX = "-1"
        End If

        If tabItemSabores.IsSelected = True Then
            fCategoriaSabor = fCategoria
            If lQtde > 0 Then
                txtQtdeCategoriaSabor.Visibility = Visibility.Visible
                runQtdeSabor.Text = lQtde
                If lQtde > 1 Then
                    runItensSabor.Text = " itens"
                Else
                    runItensSabor.Text = " item"
                End If
            Else
                txtQtdeCategoriaSabor.Visibility = Visibility.Collapsed
            End If
            If lQtdeMin > 0 Then
                txtQtdeMinimaCategoriaSabor.Visibility = Visibility.Visible
                runQtdeMinimaSabor.Text = lQtdeMin
                If lQtdeMin > 1 Then
                    runItensMinimaSabor.Text = " itens"
                Else
                    runItensMinimaSabor.Text = " item"
                End If
            Else
                txtQtdeMinimaCategoriaSabor.Visibility = Visibility.Collapsed
            End If
            CarregaSabores(False)
        ElseIf tabItemAdicionais.IsSelected = True Then
            fCategoriaAdicional = fCategoria
            If lQtde > 0 Then
                txtQtdeCategoriaAdicional.Visibility = Visibility.Visible
                runQtdeAdicional.Text = lQtde
                Me.fQtdeMaxDaCategoriaAdicional = lQtde
                If lQtde > 1 Then
                    runItensAdicional.Text = " itens"
                Else
                    runItensAdicional.Text = " item"
                End If
            Else
                txtQtdeCategoriaAdicional.Visibility = Visibility.Collapsed
            End If
            If lQtdeMin > 0 Then
                txtQtdeMinimaCategoriaAdicional.Visibility = Visibility.Visible
                runQtdeMinimaAdicional.Text = lQtdeMin
                If lQtdeMin > 1 Then
                    runItensMinimaAdicional.Text = " itens"
                Else
                    runItensMinimaAdicional.Text = " item"
                End If
            Else
                txtQtdeMinimaCategoriaAdicional.Visibility = Visibility.Collapsed
            End If
            CarregaAdicionais(False)
        ElseIf tabItemAdicionais2.IsSelected = True Then

            fCategoriaAdicional2 = fCategoria
            If lQtde > 0 Then
                txtQtdeCategoriaAdicional2.Visibility = Visibility.Visible
                runQtdeAdicional2.Text = lQtde
                Me.fQtdeMaxDaCategoriaAdicional = lQtde
                If lQtde > 1 Then
                    runItensAdicional2.Text = " itens"
                Else
                    runItensAdicional2.Text = " item"
                End If
            Else
                txtQtdeCategoriaAdicional2.Visibility = Visibility.Collapsed
            End If
            If lQtdeMin > 0 Then
                txtQtdeMinimaCategoriaAdicional2.Visibility = Visibility.Visible
                runQtdeMinimaAdicional2.Text = lQtdeMin
                If lQtdeMin > 1 Then
                    runItensMinimaAdicional2.Text = " itens"
                Else
                    runItensMinimaAdicional2.Text = " item"
                End If
            Else
                txtQtdeMinimaCategoriaAdicional2.Visibility = Visibility.Collapsed
            End If
            CarregaAdicionaisII(False)
        End If
    End Sub

    ''' <summary>
    ''' Lists the categories that have at least one option of the visible tab's type linked to the
    ''' product; when there are none, that tab is hidden. RowNumber is numbered from 0 as in the
    ''' item lists. Any error is logged together with the SQL text.
    ''' </summary>
    Public Sub CarregaCategoriasSaboresAdicionais()
        Dim lbytTipo As Byte
        Dim ltblCategoria As New Recordset
        Dim ltblAcao As New Recordset
        Dim liFor As Integer

        lbytTipo = RetornaTipoTouchObservacao()
        Dim strColor As String = "#FFFFFF"
        Try
            glSQL1 = "select 0 as RowNumber, TouchAdicionalCategoria.Quantidade, TouchAdicionalCategoria.QtdeMin, TouchAdicionalCategoria.Codigo, TouchAdicionalCategoria.Nome, TouchAdicionalCategoria.Ordem, '" & strColor & "' as BackColor "
            glSQL1 += "from TouchAdicionalCategoria "
            glSQL1 += "Inner Join TouchAdicionalCategoriaItem on TouchAdicionalCategoriaItem.Categoria = TouchAdicionalCategoria.Codigo "
            ' The raw Tipo is compared here, so type 2 matches only second add-on options.
            glSQL1 += "Inner JOIN TouchObservacao ON TouchObservacao.Codigo = TouchAdicionalCategoriaItem.Adicional and TouchObservacao.Tipo = " & lbytTipo & " "
            glSQL1 += "Inner Join TouchObservacaoProduto on TouchObservacaoProduto.ObservacaoCodigo = TouchObservacao.Codigo and TouchObservacaoProduto.Produto = " & pbProduto & " "
            glSQL1 += "Group By TouchAdicionalCategoria.Codigo, TouchAdicionalCategoria.Nome, TouchAdicionalCategoria.Ordem, TouchAdicionalCategoria.Quantidade, TouchAdicionalCategoria.QtdeMin "
            glSQL1 += "Order by Ordem, Nome "

            ltblCategoria.OpenService(glSQL1, "TouchAdicionalCategoria", "GERAL", False, True, 0)

            If ltblCategoria.EOF = True Then
                If lbytTipo = 0 Then
                    tabItemAdicionais.Visibility = Visibility.Hidden
                ElseIf lbytTipo = 1 Then
                    tabItemSabores.Visibility = Visibility.Hidden
                ElseIf lbytTipo = 2 Then
                    tabItemAdicionais2.Visibility = Visibility.Hidden
                End If

            End If

            While ltblCategoria.EOF = False
                ltblCategoria.Fields("RowNumber") = liFor
                liFor += 1
                ' The flag is only ever set to True here, so once set it stays set for the
                ' window's lifetime.
                If ltblCategoria.Fields("Quantidade") > 0 Then
                    fTemQtdeDefinidaNaCategoria = True
                End If
                ltblCategoria.MoveNext()
            End While

            ListBoxCategoriaSabor.ItemsSource = ltblCategoria.DataTable.DefaultView

            ' The list was just rebuilt with white rows, so the current category is highlighted
            ' again.
            MarcaCategoria()
        Catch ex As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL1 & ") erro (" & ex.Message & ")", True, "", "")
        End Try
    End Sub

    Public Sub SelecionaPrimeiraCategoria()
        Dim liCategoria As DataRowView
        Dim lListBoxItem As ListBoxItem

    End Sub

    Private Sub ListBoxCategoriaSabor_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ListBoxCategoriaSabor.Loaded
        SelecionaPrimeiraCategoria()
    End Sub

    ''' <summary>
    ''' Same as the parameterless overload but for any text box, such as a row's quantity box.
    ''' </summary>
    Public Sub AbrirTecladoVirtual(ByVal byTXT As TextBox)
        byTXT.SelectionStart = Len(byTXT.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handler
            fOSK = True
        End If

        byTXT.Focus()
        Exit Sub
Err_Handler:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub

    ''' <summary>
    ''' Kills every process named "osk", including ones this window did not start, and ignores kill
    ''' errors. Focus moves to cmdOK only when this window opened the keyboard.
    ''' </summary>
    Public Sub FecharTecladoVirtual()
        Dim p() As System.Diagnostics.Process
        p = System.Diagnostics.Process.GetProcessesByName("osk")
        On Error Resume Next
        For Each pr As System.Diagnostics.Process In p
            pr.Kill()
        Next
        On Error GoTo Err_Handler

        If fOSK = True Then
            fOSK = False
            cmdOK.Focus()
        End If
        Exit Sub
Err_Handler:
        MsgBox("Função FecharTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub


    ''' <summary>
    ''' The row index is stored before later handlers use fPositionSabores, and the text is selected
    ''' so typing replaces the old quantity.
    ''' </summary>
    Private Sub TxtQtdeSabor_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        AbrirTecladoVirtual(CType(sender, TextBox))

        fPositionSabores = sender.datacontext("RowNumber")

        Dim lTXT As TextBox = sender
        lTXT.SelectAll()

    End Sub


    Private Sub TxtQtdeSabor_PreviewTextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs)
        ' Any input that contains a non-digit character is marked handled, so it never reaches the
        ' text box.
        e.Handled = Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub

    ''' <summary>
    ''' Updates the row on each key release except the one that follows a swallowed space.
    ''' </summary>
    Private Sub TxtQtdeSabor_PreviewKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If fKeySpace = False Then
            AtualizaListBoxQtde(sender)
        End If
        fKeySpace = False
    End Sub

    ''' <summary>
    ''' Copies the typed number into both the DataTable row and the view item at fPositionSabores;
    ''' it writes nothing to the database. The caret then goes to the end of the stored text.
    ''' </summary>
    Public Sub AtualizaListBoxQtde(ByVal byObj As Object)
        Dim lTxtBx As TextBox
        Dim lIValue As Integer

        lTxtBx = byObj

        lIValue = glCommander.ValNull(glCommander.SoNumeros(lTxtBx.Text, ""), "**")

        fTblListViewSabores.DataTable.Rows(fPositionSabores)("Qtde") = lIValue.ToString
        ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde") = lIValue.ToString

        fKeySpace = False
        lTxtBx.SelectionStart = Len(ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde"))
    End Sub

    ''' <summary>
    ''' Space is swallowed here and flagged so the matching key-up leaves the row alone.
    ''' </summary>
    Private Sub TxtQtdeSabor_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Space Then
            e.Handled = True
            fKeySpace = True
        End If

    End Sub

    ''' <summary>
    ''' fPositionSabores was set by the preview mouse-up handler, which runs before Click. A row at
    ''' 0 has nothing to remove.
    ''' </summary>
    Private Sub CmdDOWN_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lQtde As Integer = ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde")

        If lQtde = 0 Then Exit Sub

        Dim bGravaItem As Boolean = GravaItemSabor(sender, 0)

        If bGravaItem = True Then
            ' A row at 1 is deleted by GravaItemSabor, so the whole list reloads and the counts
            ' and total are rebuilt. Larger values are decremented in place.
            If lQtde <= 1 Then
                CarregaSabores(False)
            Else
                fTblListViewSabores.DataTable.Rows(fPositionSabores)("Qtde") = IIf(lQtde > 0, lQtde - 1, lQtde)
                ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde") = IIf(lQtde > 0, lQtde - 1, lQtde)
                CalcularValorTotal()

                Dim btnAux As Button
                btnAux = Return_Parent_Button(sender)

                ' Gray marks a flavor that still has parts; transparent marks one with none.
                If ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde") = 0 Then
                    btnAux.Background = Brushes.Transparent
                Else
                    btnAux.Background = Brushes.LightGray
                End If

            End If

            AtualizaTamanho()


        End If

    End Sub

    ''' <summary>
    ''' Runs before Click on the same mouse-up, so the Click handler reads the right row.
    ''' </summary>
    Private Sub CmdDOWN_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        fPositionSabores = sender.datacontext("RowNumber")
    End Sub

    ''' <summary>
    ''' No zero guard is needed when adding; GravaItemSabor refuses increases past the product size.
    ''' </summary>
    Private Sub CmdUP_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lQtde As Integer = ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde")
        Dim bGravaItem As Boolean = GravaItemSabor(sender, 1)

        If bGravaItem = True Then
            AtualizaTamanho()
            fTblListViewSabores.DataTable.Rows(fPositionSabores)("Qtde") = lQtde + 1
            ListBoxSabores.Items.GetItemAt(fPositionSabores)("Qtde") = lQtde + 1

            CalcularValorTotal()

            Dim btnAux As Button
            btnAux = Return_Parent_Button(sender)
            btnAux.Background = Brushes.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree from the clicked button's parent to the nearest enclosing Button,
    ''' the row button whose background shows selection.
    ''' </summary>
    Public Function Return_Parent_Button(ByVal byObject As Object) As Button
        Dim dp As DependencyObject
        Dim btn As Button

        dp = VisualTreeHelper.GetParent(TryCast(byObject, Button))

        While Not TypeOf dp Is Button
            dp = VisualTreeHelper.GetParent(dp)
        End While

        btn = TryCast(dp, Button)
        Return btn
    End Function
    ''' <summary>
    ''' Walks up from the clicked button to its nearest DockPanel, the container the quantity text
    ''' boxes are looked up in by name.
    ''' </summary>
    Public Function Return_Parent_DockPanel_SenderIsButton(ByVal byObject As Object) As DockPanel
        Dim dp As DependencyObject
        Dim pnl As DockPanel

        dp = VisualTreeHelper.GetParent(TryCast(byObject, Button))

        While Not TypeOf dp Is DockPanel
            dp = VisualTreeHelper.GetParent(dp)
        End While

        pnl = TryCast(dp, DockPanel)
        Return pnl
    End Function

    ''' <summary>
    ''' Same upward walk, starting from a TextBox and stopping at the next TextBox ancestor.
    ''' </summary>
    Public Function Return_Parent_TextBox(ByVal byObject As Object) As TextBox
        Dim dp As DependencyObject
        Dim txt As TextBox

        dp = VisualTreeHelper.GetParent(TryCast(byObject, TextBox))

        While Not TypeOf dp Is TextBox
            dp = VisualTreeHelper.GetParent(dp)
        End While

        txt = TryCast(dp, TextBox)
        Return txt
    End Function

    Private Sub CmdUP_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        fPositionSabores = sender.datacontext("RowNumber")
    End Sub

    Private Sub ItensAdicionaisSabores_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Marks the first activation.
        If fLoaded = False Then
            fLoaded = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds fListSabor from the bound flavor rows whose quantity is above zero.
    ''' </summary>
    Sub MontaListaSabores()
        fListSabor.Clear()
        For Each ltblrView In ListBoxSabores.Items
            If CInt(ltblrView("Qtde")) > 0 Then
                fListSabor.Add(New Sabor With {.Qtde = ltblrView("Qtde"), .Codigo = ltblrView("Codigo")})
            End If
        Next

    End Sub

    ''' <summary>
    ''' A composition filter change reloads all three lists, even without a chosen category.
    ''' </summary>
    Private Sub ItemButtonComposicao_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        CarregarLists(True)
    End Sub

    ''' <summary>
    ''' Same flow as CmdDOWN_Click for the second add-on list. Only the view item is updated in
    ''' place, and a row at 1 triggers a full reload because its database row is deleted.
    ''' </summary>
    Private Sub cmdAdicionalII_DOWN_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim lQtde As Integer = ListBoxAdicionais2.Items.GetItemAt(fPositionAdicionalII)("Qtde")

        If lQtde = 0 Then Exit Sub

        Dim bGravaItem As Boolean = GravaItemAdicionalII(sender, 0)

        If bGravaItem = True Then
            If lQtde <= 1 Then
                CarregaAdicionaisII(False)
            Else

                ListBoxAdicionais2.Items.GetItemAt(fPositionAdicionalII)("Qtde") = IIf(lQtde > 0, lQtde - 1, lQtde)

                CalcularValorTotal()

                Dim btnAux As Button
                btnAux = Return_Parent_Button(sender)

                If ListBoxAdicionais2.Items.GetItemAt(fPositionAdicionalII)("Qtde") = 0 Then
                    btnAux.Background = Brushes.Transparent
                Else
                    btnAux.Background = Brushes.LightGray
                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' These preview handlers store the row index before the matching Click handlers read it.
    ''' </summary>
    Private Sub cmdAdicionalII_DOWN_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        fPositionAdicionalII = sender.datacontext("RowNumber")
    End Sub

    Private Sub txtQtdeAdicionalII_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        fPositionAdicionalII = sender.datacontext("RowNumber")
    End Sub

    ''' <summary>
    ''' Increases are limited inside GravaItemAdicionalII. On success the view item, the total and
    ''' the gray row background are updated.
    ''' </summary>
    Private Sub cmdAdicionalII_UP_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lQtde As Integer = ListBoxAdicionais2.Items.GetItemAt(fPositionAdicionalII)("Qtde")
        Dim bGravaItem As Boolean = GravaItemAdicionalII(sender, 1)

        If bGravaItem = True Then

            ListBoxAdicionais2.Items.GetItemAt(fPositionAdicionalII)("Qtde") = lQtde + 1

            CalcularValorTotal()

            Dim btnAux As Button
            btnAux = Return_Parent_Button(sender)
            btnAux.Background = Brushes.LightGray
        End If
    End Sub

    Private Sub cmdAdicionalII_UP_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        fPositionAdicionalII = sender.datacontext("RowNumber")
    End Sub
End Class
