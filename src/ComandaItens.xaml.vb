' Shows the unpaid items of the comanda numbered pbComanda in a list box. Each row comes from one
' SQL query that also returns display text, colours and Visibility strings, so the item template
' can bind to them directly. Two sort buttons switch the list between inclusion order
' (Comanda.Controle) and product name, and two state fields record which one is active and in
' which direction; every reload passes that choice to CarregaDados as an ORDER BY clause.
' Cancelling an item checks a permission or a password, widens to the whole combo when the item
' belongs to one, logs and deletes each row, then reloads with the current sort. A separate
' converter derives a width from the global screen width.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media

Public Class ComandaItens
    ''' <summary>
    ''' Name sort state: 0 means the name button is inactive, 1 ascending, -1 descending. After load
    ''' or any sort click, exactly one of the two sort fields is non-zero.
    ''' </summary>
    Dim fStatusOrdenarNome As Integer
    ''' <summary>
    ''' Inclusion-order sort state with the same encoding: 0 inactive, 1 ascending by
    ''' Comanda.Controle, -1 descending.
    ''' </summary>
    Dim fStatusOrdenarItem As Integer
    Private ReadOnly fToast As Toast.Toast = New Toast.Toast()
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada de InitializeComponent().
    End Sub
    ''' <summary>
    ''' Picks the background image by exact screen width; any width other than the four listed gets
    ''' the same image as 1024. Then it loads the list newest first and sets the sort state to
    ''' match: inclusion descending, name inactive.
    ''' </summary>
    Private Sub ComandaItens_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Select Case glScreenWidth
            Case 1024
                Me.Background = pbVetImagensTelaPrincipal(32)
            Case 1366
                Me.Background = pbVetImagensTelaPrincipal(49)
            Case 1600
                Me.Background = pbVetImagensTelaPrincipal(52)
            Case 1920
                Me.Background = pbVetImagensTelaPrincipal(50)
            Case Else
                Me.Background = pbVetImagensTelaPrincipal(32)
        End Select

        cmdFechar.Background = pbVetImagensTelaPrincipal(21)

        CarregaDados("Comanda.Controle desc")

        cmdOrdenarInclusao.Background = pbVetImagensTelaPrincipal(31)
        fStatusOrdenarItem = -1

        cmdOrdernarNome.Background = pbVetImagensTelaPrincipal(26)
        fStatusOrdenarNome = 0

    End Sub
    ''' <summary>
    ''' Sets the window to the global screen size and makes that size the minimum too, so the window
    ''' cannot be resized smaller.
    ''' </summary>
    Public Sub AjustaResolucao()
        Me.MinWidth = glScreenWidth
        Me.MinHeight = glScreenHeight
        Me.Height = glScreenHeight
        Me.Width = glScreenWidth

    End Sub
    ''' <summary>
    ''' Builds and runs the item query, then rebinds the list to the resulting DataTable view.
    ''' byOrderBy is appended verbatim after "order by", so it must be a valid column expression
    ''' such as "P.Nome desc". With no argument the list is ordered by product name ascending.
    ''' </summary>
    Public Sub CarregaDados(Optional byOrderBy As String = "P.Nome")
        Dim Rst As New CentralCompumate.Net.Recordset()
        ' Correlated subquery that joins each item's observations into one comma-separated string.
        ' FOR XML PATH('') concatenates the ", name" pieces and STUFF removes the first two
        ' characters, the leading ", ". Observations of Tipo 1 get their quantity as a prefix, so
        ' Qtde 2 of an observation named X yields "2 x X". With no observations the result is ''.
        glSQL3 = "isnull((select stuff(( select ', ' + Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + touchObservacao.Nome else touchObservacao.Nome end "
        glSQL3 &= "from Comanda C "
        glSQL3 &= "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL3 &= "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
        glSQL3 &= "where C.Controle = Comanda.Controle "
        glSQL3 &= "for xml path ('') ), 1, 2, '')), '') "

        glSQL1 = ""
        ' One row per product present in this comanda, with the smallest type-0 file name. That
        ' name is prefixed with the application's Imagens folder, plus "tn_" when
        ' glUtilizarImagensProcessadas is set. The left join keeps products that have no file.
        glSQL1 &= "Select Codigo,Nome, ('" & glCommander.Path & "\Imagens\" & IIf(glUtilizarImagensProcessadas, "tn_", "") & "' + min(produtoarquivo.Arquivo)) as Arquivo, min(produtoarquivo.Tipo) as Tipo,min(produtoarquivo.Item) as Item, min(produtoarquivo.Controle) as ControleImage "
        glSQL1 &= "from produto "
        glSQL1 &= "inner join Comanda on Comanda.Produto = Produto.Codigo and Comanda.Comanda = " & pbComanda & " "
        glSQL1 &= "left join produtoarquivo "
        glSQL1 &= "on produto.codigo = produtoarquivo.produto and produtoarquivo.tipo = 0 "
        glSQL1 &= "group by Codigo, Nome "

        ' Quantidade is the unpaid remainder, Quantidade minus QuantidadePaga. Valor charges that
        ' remainder at the unit price, plus, per unit, the sum of each observation's ValorSomSub
        ' times its Qtde. For example, remainder 2, unit price 10 and one observation of 1.5 with
        ' Qtde 2 give 3 * 2 + 2 * 10 = 26.
        glSQL2 = "Select  Comanda.Controle, Comanda.Comanda, Comanda.Produto, Convert(float, Comanda.Quantidade) - Convert(float, Comanda.QuantidadePaga) as Quantidade, Comanda.ValorUnitario, "
        glSQL2 &= "((ISNULL(SUM(Isnull(ComandaItemObservacao.ValorSomSub, 0) * Isnull(ComandaItemObservacao.Qtde, 0)),0) * (Comanda.Quantidade - QuantidadePaga)) + ((Comanda.quantidade - QuantidadePaga) * valorunitario)) as Valor, "
        glSQL2 &= "P.Nome, P.Arquivo, ('" & pbVetImagensTelaPrincipal(25).imagesource.urisource.localpath & "') as ImagemDeletar, Status, "
        ' Status codes map to a label and a hex colour; 20 and 21 share one pair, and any other
        ' code yields NULL for both.
        glSQL2 &= "case status when 0 then 'Novo' when 10 then 'Em produção' when 20 then 'Impresso/Produção' when 21 then 'Impresso/Produção' when 30 then 'Aguardando entrega' when 40 then 'Entregue' end as StatusNome, "
        glSQL2 &= "case status when 0 then '#e41b23' when 10 then '#ffc220' when 20 then '#212121' when 21 then '#212121' when 30 then '#339c09' when 40 then '#007dc6' end as StatusCor, "
        ' The Visibility columns hold the literal names 'Visible' or 'Collapsed', so each optional
        ' block in a row (combo, observation, additions, transfer origin) shows only when it has
        ' content.
        glSQL2 &= "case IsNull(ComandaCombo.Descricao, '') when '' then '' else IsNull(ComandaCombo.Descricao, '') END as Combo, case IsNull(ComandaCombo.Descricao, '') when '' then 'Collapsed' else 'Visible' END as ComboVisibility, "
        glSQL2 &= "case isnull(Comanda.Observacao,'') when '' then '' else Comanda.Observacao end as Observacao, case IsNull(Comanda.Observacao, '') when '' then 'Collapsed' else 'Visible' END as ObservacaoVisibility, "
        glSQL2 &= "" & glSQL3 & " as Adicionais, "
        ' glSQL3 is embedded twice: once for the text and once inside this CASE to decide whether
        ' that text is shown.
        glSQL2 &= "case " & glSQL3 & " when '' then 'Collapsed' else 'Visible' END as AdicionaisVisibility, "
        ' The transfer origin columns read ComandaTransferencia for this item; 0 means no
        ' transfer, which hides the origin block.
        glSQL2 &= "Case when Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) > 0 then 'Visible' else 'Collapsed' end as ComandaMesaOrigemVisibility, "
        glSQL2 &= "Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) as ComandaOrigem, "
        glSQL2 &= "Isnull((Select MesaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By MesaOrigem), 0) as MesaOrigem, "
        ' The item value is hidden when glUF is "SC" and shown for any other value.
        If glUF <> "SC" Then
            glSQL2 &= "'Visible' as ValorItemComandaMesaVisibility "
        Else
            glSQL2 &= "'Collapsed' as ValorItemComandaMesaVisibility "
        End If

        ' Joins each item to the per-product subquery; the GROUP BY below lets SUM total the
        ' observation values per item.
        glSQL2 &= "from Comanda inner join (" & glSQL1 & ") as P on Comanda.Produto = P.Codigo  and Comanda.Comanda = " & pbComanda & " "
        glSQL2 &= "left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL2 &= "Left Join ComandaCombo on ComandaCombo.ProdutoVinculado = Comanda.ProdutoCombo "
        glSQL2 &= "group by Comanda.Controle, Comanda.Comanda, Comanda.Produto, Comanda.Quantidade, QuantidadePaga, ValorUnitario, P.Nome, P.Arquivo, Status, Comanda.Observacao, ComandaCombo.Descricao "

        glSQL2 &= " order by " & byOrderBy


        ' The rebind replaces the whole ItemsSource, so the list reflects the rows just read.
        Rst.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
        ListBoxIComandaItens.ItemsSource = Rst.DataTable.DefaultView


    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Me.Close()
    End Sub

    Private Sub CmdItemDeletar_Click(sender As Object, e As RoutedEventArgs)
        DeletarItem(sender)
    End Sub
    ''' <summary>
    ''' sender is the clicked element, and its DataContext is the row's DataRowView. Controle,
    ''' Produto, Nome, Comanda and Quantidade are read from it late-bound.
    ''' </summary>
    Sub DeletarItem(sender As Object)
        Dim scpMSG As New DialogTypes
        Dim byStatusComandaItem As Byte = sender.DataContext.Item("Status")

        ' The operator permission check applies only when no password is required. When
        ' glExigirSenha is set, authorisation comes from the password form after the confirmation
        ' instead.
        If Not glExigirSenha Then
            If Not OperadorPodeExcluirItem() Then
                ExibeMensagem("Não permitido! " & vbCrLf & "Operador Não tem Permissão para CANCELAR itens!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
                Exit Sub
            End If
        End If

        scpMSG.pbMensagemMSGBOX = "Deseja CANCELAR o item da comanda?" & vbCrLf & sender.DataContext.Item("Produto") & " - " & sender.DataContext.Item("Nome") & vbCrLf & "Quantidade = " & sender.DataContext.Item("Quantidade")

        scpMSG.pbTipoMensagemMSGBOX = DialogTypes.TipoMensagemMSGBOX.YesNo
        scpMSG.pbTipoMensagemIconeMSGBOX = DialogTypes.TipoMensagemIconeMSGBOX.Warning

        If scpMSG.ShowDialog Then

            If glExigirSenha Then

                Dim FormSenha As New FrmSenha
                FormSenha.pbCaption = "Senha para Cancelamento do Item da Comanda"
                FormSenha.pbOperacao = "CANCELAR ITEM"
                FormSenha.pbOBSLog = "Cancelamento de item da comanda " & sender.DataContext.Item("Comanda") & " -> Produto: " & sender.DataContext.Item("Produto") & " - " & sender.DataContext.Item("Nome")

                FormSenha.ShowDialog()


                ' FrmSenha reports success through the global glOperadorValidado. Resetting it
                ' here means the next check starts from False.
                If glOperadorValidado = True Then
                    glOperadorValidado = False
                Else

                    Exit Sub
                End If
            End If

            'Deletar o Item da Comanda!
            Dim Rst As New CentralCompumate.Net.Recordset()
            ' Re-reads the item to see whether it belongs to a combo. If the row is no longer
            ' found, nothing is deleted and the list is not reloaded.
            glSQL2 = "select ProdutoComboControle from Comanda where controle = " & sender.DataContext.Item("Controle")
            Rst.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
            If Not Rst.EOF Then
                ' A positive ProdutoComboControle links the item to a combo. After a second
                ' confirmation, every row sharing that value is cancelled, not only the clicked
                ' one: each is printed when glImprimirCancelamentos is set, logged and deleted.
                ' Declining leaves everything untouched.
                If Rst.Fields("ProdutoComboControle") > 0 Then
                    Dim ComboControle As Double
                    Dim scpMSG1 As New DialogTypes With {.pbMensagemMSGBOX = "Item pertence a um Combo. Todos os itens do Combo serão removidos." & vbCrLf & vbCrLf & "Confirma?", .pbTipoMensagemMSGBOX = DialogTypes.TipoMensagemMSGBOX.YesNo}

                    scpMSG1.pbTipoMensagemIconeMSGBOX = DialogTypes.TipoMensagemIconeMSGBOX.Warning
                    If scpMSG1.ShowDialog Then
                        ComboControle = Rst.Fields("ProdutoComboControle")
                        glSQL2 = "select Controle from Comanda where ProdutoComboControle = " & ComboControle
                        Rst.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
                        Do While Not Rst.EOF
                            If glImprimirCancelamentos Then
                                Imprimir_Cancelamento_Setor(Rst.Fields("Controle"), sender.DataContext.Item("Comanda"))
                            End If

                            GravaHistoricoCancelamento_ExcluirItem_ExcluiItemObservacao(Rst.Fields("Controle"))
                            Rst.MoveNext()
                        Loop
                    Else
                        Exit Sub
                    End If
                Else
                    ' A plain item: only the clicked row is printed (if enabled), logged and
                    ' deleted.
                    If glImprimirCancelamentos Then
                        Call Imprimir_Cancelamento_Setor(sender.DataContext.Item("Controle"), sender.DataContext.Item("Comanda"))
                    End If
                    GravaHistoricoCancelamento_ExcluirItem_ExcluiItemObservacao(sender.DataContext.Item("Controle"))
                End If
                ' The list reloads in the order its sort buttons show.
                CarregaDados(If(fStatusOrdenarItem <> 0, "Comanda.Controle" & If(fStatusOrdenarItem = -1, " desc", ""), "P.Nome" & If(fStatusOrdenarNome = -1, " desc", "")))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Writes the cancellation history for the row while it still exists, then removes the Comanda
    ''' row and its observation rows. Each delete is a separate service call with its own new Guid.
    ''' </summary>
    Sub GravaHistoricoCancelamento_ExcluirItem_ExcluiItemObservacao(byControle As Double)
        GravaHistoricoCancelamento(pbComanda, byControle)
        Service.ExecuteService("Delete from Comanda Where Controle = " & byControle, "GERAL", System.Guid.NewGuid, False, True)
        Service.ExecuteService("Delete from ComandaItemObservacao Where ControleComanda = " & byControle, "GERAL", System.Guid.NewGuid, False, True)
    End Sub

    ''' <summary>
    ''' Toggles name order: from inactive or descending it goes ascending, from ascending it goes
    ''' descending, and the button image follows. The inclusion button is reset to its inactive
    ''' image and state 0, so DeletarItem then reloads by name.
    ''' </summary>
    Private Sub CmdOrdernarNome_Click(sender As Object, e As RoutedEventArgs) Handles cmdOrdernarNome.Click
        If fStatusOrdenarNome <> 0 Then
            If fStatusOrdenarNome = -1 Then
                CarregaDados("P.Nome")
                cmdOrdernarNome.Background = pbVetImagensTelaPrincipal(27)
                fStatusOrdenarNome = 1
            Else
                CarregaDados("P.Nome desc")
                cmdOrdernarNome.Background = pbVetImagensTelaPrincipal(28)
                fStatusOrdenarNome = -1
            End If
        Else
            CarregaDados("P.Nome")
            cmdOrdernarNome.Background = pbVetImagensTelaPrincipal(27)
            fStatusOrdenarNome = 1
        End If
        cmdOrdenarInclusao.Background = pbVetImagensTelaPrincipal(29)
        fStatusOrdenarItem = 0

    End Sub

    ''' <summary>
    ''' The same three-state toggle for inclusion order by Comanda.Controle; it deactivates the name
    ''' button, mirroring CmdOrdernarNome_Click.
    ''' </summary>
    Private Sub CmdOrdenarInclusao_Click(sender As Object, e As RoutedEventArgs) Handles cmdOrdenarInclusao.Click

        If fStatusOrdenarItem <> 0 Then
            If fStatusOrdenarItem = -1 Then
                CarregaDados("Comanda.Controle")
                cmdOrdenarInclusao.Background = pbVetImagensTelaPrincipal(30)
                fStatusOrdenarItem = 1
            Else
                CarregaDados("Comanda.Controle desc")
                cmdOrdenarInclusao.Background = pbVetImagensTelaPrincipal(31)
                fStatusOrdenarItem = -1
            End If
        Else
            CarregaDados("Comanda.Controle")
            cmdOrdenarInclusao.Background = pbVetImagensTelaPrincipal(30)
            fStatusOrdenarItem = 1
        End If
        cmdOrdernarNome.Background = pbVetImagensTelaPrincipal(26)
        fStatusOrdenarNome = 0

    End Sub

    ''' <summary>
    ''' Escape closes the window, the same as cmdFechar.
    ''' </summary>
    Private Sub ComandaItens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Hover handlers for an item's Border: leaving restores white and entering applies
    ''' glFontFillColor. sender must be a Border, or the conversion fails at run time.
    ''' </summary>
    Sub MudaCorBackgroundListBoxItemOnLeave(sender As Object, e As MouseEventArgs)

        Dim itemBorder As Border = sender

        itemBorder.Background = Brushes.White

    End Sub
    Sub MudaCorBackgroundListBoxItemOnEnter(sender As Object, e As MouseEventArgs)

        Dim itemBorder As Border = sender

        itemBorder.Background = glFontFillColor

    End Sub
End Class

''' <summary>
''' Ignores the bound value and returns a width string computed from the global screen width. It
''' subtracts 100 below 1366 and 87 from 1366 up, so 1024 gives "924" and 1920 gives "1833".
''' </summary>
Public Class ItensWidthConverter : Implements IValueConverter

    ''' <summary>
    ''' The reverse conversion only returns the trimmed text; value must not be Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value.ToString().Trim()
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim GridValor As Integer = 50
        If glScreenWidth >= 1366 Then
            GridValor -= 13
        End If

        Return (glScreenWidth - (GridValor + 50)).ToString()

    End Function

End Class
