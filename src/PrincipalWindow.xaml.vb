' Adds items to the open order held in pbComanda and keeps this window's total and item list in
' step with the stored rows. Three entry points each build a column list in a Recordset and run an
' INSERT INTO Comanda through Service.ExecuteServiceID: a button path that can check daily stock
' and open scale and flavour dialogs, a barcode-reader path that also decodes weight-encoded
' labels, and a search path that inserts directly. They share window and global state such as
' pbComanda, pbMesa, fNumero, glVendedor and pbValorProdutoBalanca. Each of them ends by calling
' AtualizaNumero, AtualizaTotal and AtualizaItens.
Imports CentralCompumate.Net
Imports CentralCompumate.Net.Recordset

Partial Public Class PrincipalWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns a shortened client name: the first two words plus the last one. For example, "Ana
    ''' Maria da Silva" gives "Ana Maria Silva", a two-word name stays whole and a single word is
    ''' returned alone. If the query does not open, the result stays the empty string set below.
    ''' </summary>
    Public Function RetornaNomeClienteTeleEntregaVemBuscar(ByVal byCliente As Double) As String
        Dim mySQL = New Recordset
        RetornaNomeClienteTeleEntregaVemBuscar = ""
        glSQL1 = "Select Forcli.Codigo as Cliente, Forcli.Nome as NomeCliente "
        glSQL1 = glSQL1 & "From Forcli "
        glSQL1 = glSQL1 & "where Codigo = " & byCliente
        If mySQL.OpenService(glSQL1, "Forcli", "GERAL", False, True, 0) Then
            Dim nomeCliente = mySQL.Fields("NomeCliente").Split(" "c)
            ' This function also sets glCliente as a side effect, and GravaItem checks that value
            ' when glClienteObrigatorio is on.
            glCliente = mySQL.Fields("Cliente")
            If nomeCliente.Length > 1 Then
                If nomeCliente.Length > 2 Then
                    RetornaNomeClienteTeleEntregaVemBuscar = nomeCliente(0) & " " & nomeCliente(1) & " " & nomeCliente(nomeCliente.Length - 1)
                Else
                    RetornaNomeClienteTeleEntregaVemBuscar = nomeCliente(0) & " " & nomeCliente(1)
                End If
            ElseIf nomeCliente.Length = 1 Then
                RetornaNomeClienteTeleEntregaVemBuscar = nomeCliente(0)
            Else
                RetornaNomeClienteTeleEntregaVemBuscar = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' byObjeto is late-bound, and its datacontext must supply Codigo, BalancaTipo, ExPrecoVenda,
    ''' Nome, ProibidoMenor and Tamanho. The checks run in order (client, order number, quantity,
    ''' stock, scale, age), then the insert, then the refresh and finally the flavour dialog.
    ''' </summary>
    Public Sub GravaItem(ByVal byObjeto)
        Dim mySQL As New Recordset
        Dim lProduto As Double
        Dim dControle As Double
        Dim Tamanho = ""

        ' When a client is required and none is selected, the method stops before any other check.
        If glClienteObrigatorio Then
            If glCliente = 0 Then
                ExibeMensagem("Comanda Sem Cliente!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
                Exit Sub
            End If
        End If

        ' A zero order number or a zero quantity only shows a toast, and nothing is stored.
        If pbComanda = 0 Then
            MSGToast(myToast, "É necessário um número de comanda!", Toast.Toast.ToastDuration.Normal, 36, 650, New System.Windows.Thickness(0, 0, 0, 10), 0)
        Else
            If fNumero = 0 Then
                MSGToast(myToast, "É necessário uma quantidade!", Toast.Toast.ToastDuration.Normal, 36, 500, New System.Windows.Thickness(0, 0, 0, 10), 0)
            Else
                If glMostrarEstoqueDiario Then
                    Dim dtDisponivel = New Recordset

                    ' The query comes from RetornaSqlQtdeItensDisponiveisParaDataEntrega for this
                    ' product and is read through its Disponivel column.
                    glSQL2 = RetornaSqlQtdeItensDisponiveisParaDataEntrega(byObjeto.datacontext("Codigo"))

                    If dtDisponivel.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0) Then
                        ' A Disponivel of -9999 skips every stock check below.
                        If dtDisponivel.Fields("Disponivel") <> -9999 Then

                            ' For scale products (non-empty BalancaTipo) fator is 0, so only the
                            ' zero-stock test can block them. For other products: with Disponivel
                            ' 5 and fNumero 2 the remainder is 3 and nothing is shown. With
                            ' Disponivel 3 the remainder is 1 and an alert is shown. With
                            ' Disponivel 1 the remainder is -1 and the item is refused.
                            Dim fator = IIf(byObjeto.datacontext("BalancaTipo") <> "", 0, fNumero)

                            'Se produto possuir estoque infinito não pode validar estoque insuficiente.
                            If dtDisponivel.Fields("Disponivel") = 0 Then
                                ExibeMensagem("Estoque Insuficiente!" & vbNewLine, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                                Exit Sub
                            End If

                            If dtDisponivel.Fields("Disponivel") - fator < 0 Then
                                ExibeMensagem("Estoque Insuficiente!" & vbNewLine & "Estoque atual: " & dtDisponivel.Fields("Disponivel"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                                Exit Sub
                            End If

                            ' The empty Then branch means only a remainder of 1 or less triggers
                            ' the alert, and the alert does not stop the insert.
                            If dtDisponivel.Fields("Disponivel") - fator > 1 Then
                            Else
                                ExibeMensagem("Atenção! Estoque disponível: " & (dtDisponivel.Fields("Disponivel") - fator), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                            End If
                        End If
                    End If
                End If

                If byObjeto.datacontext("BalancaTipo") <> "" Then
                    If glUtilizarPeso Then
                        If byObjeto.datacontext("ExPrecoVenda") <= 0 Then
                            MSGToast(myToast, "Produto não incluído!", Toast.Toast.ToastDuration.Normal, 36, 500, New System.Windows.Thickness(0, 0, 0, 10), 0)
                            Exit Sub
                        End If

                        ' The weight dialog receives the product's code, name and price. This
                        ' method itself inserts nothing for BalancaTipo "P" while glUtilizarPeso
                        ' is on, because of the condition before the insert.
                        Dim produtoBalanca = New ProdutoBalancaPeso
                        produtoBalanca.fItemPeso = byObjeto.datacontext("Codigo")
                        produtoBalanca.fNomeProdutoPeso = byObjeto.datacontext("Nome")
                        produtoBalanca.fExPrecoVenda = byObjeto.datacontext("ExPrecoVenda")
                        produtoBalanca.Owner = Me
                        produtoBalanca.ShowDialog()
                    Else
                        Dim produtoBalanca = New ProdutoBalanca
                        ' The value is reset before the dialog opens, so a price left over from an
                        ' earlier item cannot be read as this item's price.
                        pbValorProdutoBalanca = 0

                        produtoBalanca.Owner = Me
                        produtoBalanca.ShowDialog()

                        ' -1 is the cancel value. It is reset to 0 before leaving so the next item
                        ' starts clean.
                        If pbValorProdutoBalanca = -1 Then
                            pbValorProdutoBalanca = 0
                            MSGToast(myToast, "Produto não incluído!", Toast.Toast.ToastDuration.Normal, 36, 500, New System.Windows.Thickness(0, 0, 0, 10), 0)
                            Exit Sub
                        End If
                    End If
                End If

                ' This check runs after the scale dialogs, so it clears any price entered there
                ' before refusing the item.
                If byObjeto.datacontext("ProibidoMenor") <> 0 And glMenorIdade Then
                    pbValorProdutoBalanca = 0
                    MSGToast(myToast, "Produto PROIBIDO para Menores!", Toast.Toast.ToastDuration.Normal, 36, 650, New System.Windows.Thickness(0, 0, 0, 10), 0)
                    Exit Sub
                End If

                ' The row is inserted unless weight mode is on and the product type is "P",
                ' compared case-insensitively.
                If glUtilizarPeso = False Or UCase(byObjeto.datacontext("BalancaTipo")) <> "P" Then
                    mySQL.Clear()
                    ' TP.SemAspas puts "@Controle" and, further down, GETDATE() into the statement
                    ' unquoted, so the database evaluates them rather than storing the text.
                    mySQL.Add("Controle", "@Controle", TP.SemAspas)
                    mySQL.Add("Comanda", pbComanda, TP.Numero)
                    mySQL.Add("Mesa", pbMesa, TP.Numero)
                    mySQL.Add("Produto", byObjeto.datacontext("Codigo"), TP.Numero)
                    mySQL.Add("Quantidade", CDbl(fNumero))
                    ' A positive price from the ProdutoBalanca dialog overrides the catalogue
                    ' price.
                    If pbValorProdutoBalanca > 0 Then
                        mySQL.Add("ValorUnitario", pbValorProdutoBalanca, TP.Numero)
                    Else
                        mySQL.Add("ValorUnitario", byObjeto.datacontext("ExPrecoVenda"), TP.Numero)
                    End If
                    mySQL.Add("Data", "GETDATE()", TP.SemAspas)
                    mySQL.Add("Vendedor", glVendedor)

                    If pbComandaTeleEntrega > 0 Then
                        mySQL.Add("TeleEntrega", 1)
                    End If

                    glCommander.AtribuirDataOperador(mySQL)
                    ' The price is cleared once it has been used, so the next item does not
                    ' inherit it.
                    pbValorProdutoBalanca = 0

                    lProduto = byObjeto.datacontext("Codigo")
                    Tamanho = byObjeto.datacontext("Tamanho")

                    ' The value returned here is handed to the flavour dialog as
                    ' pbComandaControle, tying the flavours to this row.
                    dControle = Service.ExecuteServiceID("INSERT INTO Comanda " & mySQL.Insert(False), "GERAL", System.Guid.NewGuid, False, True)
                End If

                ' With daily stock on, the category is reloaded so that the displayed availability
                ' includes this item.
                AtualizaNumero(0, True)
                AtualizaNumero(1, False)
                AtualizaTotal()
                AtualizaItens()
                If glMostrarEstoqueDiario Then CarregarItemCategoriaClick(fCategoria)

                If glUtilizarLayoutSabor Then
                    ' The flavour dialog opens only when glCommander.SoNumeros returns non-empty
                    ' text for the product's Tamanho. After it closes, the total and the list are
                    ' refreshed again.
                    If glUtilizarLayoutSabor And glCommander.SoNumeros(Tamanho, "") <> "" Then
                        Dim itemSabor = New ItensAdicionaisSabores
                        itemSabor.pbProduto = lProduto
                        itemSabor.pbComandaControle = dControle
                        itemSabor.Owner = Me
                        itemSabor.ShowDialog()

                        AtualizaTotal()
                        AtualizaItens()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' byObjeto.text holds the scanned code. Codes longer than 6 characters are first looked up
    ''' with BuscaProdutoBarra. If that finds nothing and the code is 13 characters starting with
    ''' "2", it is read as a weight label carrying the product code and the line value. Every
    ''' failure clears txtProdutoBarra and returns focus to it for the next scan.
    ''' </summary>
    Public Sub GravaItemLeitor(ByVal byObjeto)
        Dim mySQL As New Recordset
        Dim lProduto, dValorUnitario, dValorLinha As Double
        Dim lQtde As Int16
        Dim Pesavel As Boolean
        Dim ArredondaTruncate As Boolean
        Dim ExPrecoVenda As Double
        Dim Item As New Recordset

        If glClienteObrigatorio Then
            If glCliente = 0 Then
                ExibeMensagem("Comanda Sem Cliente!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
                Exit Sub
            End If
        End If

        If pbComanda = 0 Then
            MSGToast(myToast, "É necessário um número de comanda!", Toast.Toast.ToastDuration.Normal, 36, 650, New System.Windows.Thickness(0, 0, 0, 10), 0)
        Else
            If fNumero = 0 Then
                MSGToast(myToast, "É necessário uma quantidade!", Toast.Toast.ToastDuration.Normal, 36, 500, New System.Windows.Thickness(0, 0, 0, 10), 0)
            Else
                ' Fallbacks apply when a global cannot be converted: 6 product digits and rounding
                ' mode True.
                Try
                    lQtde = glDigitosBalanca
                Catch ex As Exception
                    lQtde = 6
                End Try
                Try
                    ArredondaTruncate = glECFArredonda
                Catch ex As Exception
                    ArredondaTruncate = True
                End Try
                Pesavel = False
                If byObjeto.text.ToString.Trim.Length > 6 Then
                    lProduto = BuscaProdutoBarra(byObjeto.text.ToString.Trim)
                    If lProduto = 0 Then
                        If byObjeto.text.ToString.Trim.Substring(0, 1) = "2" And byObjeto.text.ToString.Trim.Length = 13 Then
                            ' Example with lQtde 6: for "2001234012345", Mid from position 2 takes
                            ' "001234", giving product 1234. Further down, Mid from position 8 for
                            ' 5 characters takes "01234", giving 12.34.
                            lProduto = Mid(byObjeto.text.ToString.Trim, 2, lQtde)
                            Pesavel = True
                        Else
                            MSGToast(myToast, "Código de barras inválido!", Toast.Toast.ToastDuration.Normal, 36, 550, New System.Windows.Thickness(0, 0, 0, 10), 0)
                            txtProdutoBarra.Text = ""
                            txtProdutoBarra.Focus()
                            Exit Sub
                        End If
                    End If
                Else
                    lProduto = BuscaProdutoBarra(byObjeto.text.ToString.Trim)
                End If
                If Pesavel Then
                    ' Weight labels must pass CalculateCheckSum on the full code before the
                    ' product is read.
                    If Not CalculateCheckSum(byObjeto.text.ToString.Trim, False) Then
                        MSGToast(myToast, "Código de barras inválido!", Toast.Toast.ToastDuration.Normal, 36, 600, New System.Windows.Thickness(0, 0, 0, 10), 0)
                        txtProdutoBarra.Text = ""
                        txtProdutoBarra.Focus()
                        Exit Sub
                    Else
                        If Not Item.OpenService("Select * from produto where codigo = " & lProduto, "Produto", "GERAL", False, True, 0) Then
                            txtProdutoBarra.Text = ""
                            txtProdutoBarra.Focus()
                            Exit Sub
                        Else
                            ' A positive price is required because the line value is divided by it
                            ' below.
                            If Item.Fields("ExprecoVenda") <= 0 Then
                                MSGToast(myToast, "Produto deve ter valor!", Toast.Toast.ToastDuration.Normal, 36, 600, New System.Windows.Thickness(0, 0, 0, 10), 0)
                                txtProdutoBarra.Text = ""
                                txtProdutoBarra.Focus()
                                Exit Sub
                            Else
                                ExPrecoVenda = Item.Fields("ExPrecoVenda")
                                dValorLinha = Mid(byObjeto.text.ToString.Trim, 8, 5) / 100
                                If Item.Fields("BalancaTipo") = "P" Then
                                    ' For type "P", quantity is value divided by price, kept to 3
                                    ' decimals. For example, 12.34 / 24.90 gives 0.496.
                                    fNumero = CDec(Format(dValorLinha / Item.Fields("ExPrecoVenda"), "0.000"))
                                Else
                                    ' If the value is a whole number of units at 3 decimals, that
                                    ' count becomes the quantity: price 5.00 and value 15.00 give
                                    ' 3. Otherwise the item is one unit at the label value: 12.34
                                    ' at 5.00 gives a quantity of 1 at 12.34.
                                    If Format(Int(dValorLinha / Item.Fields("ExPrecoVenda")), "0.000") = Format((dValorLinha / Item.Fields("ExPrecoVenda")), "0.000") Then
                                        fNumero = dValorLinha / Item.Fields("ExPrecoVenda")
                                        dValorLinha = fNumero * Item.Fields("ExPrecoVenda")
                                    Else
                                        ExPrecoVenda = dValorLinha
                                        fNumero = 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    Item.OpenService("Select * from produto where codigo = " & lProduto, "Produto", "GERAL", False, True, 0)
                    If Not Item.EOF Then
                        ' The unit price is kept to 3 decimals. A code that finds no product
                        ' is refused.
                        dValorUnitario = Format(Item.Fields("ExPrecoVenda"), "0.000")
                        ExPrecoVenda = dValorUnitario
                    Else
                        MSGToast(myToast, "Código de barras inválido!", Toast.Toast.ToastDuration.Normal, 36, 550, New System.Windows.Thickness(0, 0, 0, 10), 0)
                        txtProdutoBarra.Text = ""
                        txtProdutoBarra.Focus()
                        Exit Sub
                    End If
                End If
                ' Without rounding mode, a weight label's quantity is raised in 0.0001 steps until
                ' quantity times price reaches the label value, and the line value is then
                ' truncated to cents. For example, 0.496 × 24.90 = 12.3504, so the loop does not
                ' run and Fix gives 12.35. dValorLinha is not among the inserted columns, so it
                ' reaches the row only through fNumero.
                If Not ArredondaTruncate Then
                    If Pesavel Then
                        While dValorLinha > (CDbl(fNumero) * ExPrecoVenda)
                            fNumero += 0.0001
                        End While
                    End If
                    dValorLinha = Fix((fNumero * ExPrecoVenda) * 100) / 100
                    dValorUnitario = ExPrecoVenda
                Else
                    dValorLinha = fNumero * ExPrecoVenda
                    dValorUnitario = ExPrecoVenda
                End If
                ' Unlike GravaItem, this insert never sets TeleEntrega.
                mySQL.Clear()
                mySQL.Add("Controle", "@Controle", TP.SemAspas)
                mySQL.Add("Comanda", pbComanda, TP.Numero)
                mySQL.Add("Mesa", pbMesa, TP.Numero)
                mySQL.Add("Produto", lProduto, TP.Numero)
                mySQL.Add("Quantidade", fNumero)
                mySQL.Add("ValorUnitario", dValorUnitario)
                mySQL.Add("Data", "GETDATE()", TP.SemAspas)
                mySQL.Add("Vendedor", glVendedor)

                glCommander.AtribuirDataOperador(mySQL)

                Service.ExecuteServiceID("INSERT INTO Comanda " & mySQL.Insert(False), "GERAL", System.Guid.NewGuid, False, True)

                ' The field is cleared and refocused for the next scan.
                txtProdutoBarra.Text = ""
                txtProdutoBarra.Focus()

                AtualizaNumero(0, True)
                AtualizaNumero(1, False)
                AtualizaTotal()
                AtualizaItens()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This method makes none of the client, order-number or quantity checks the other two entry
    ''' points make. byObjeto must expose Codigo and ExPrecoVenda as properties.
    ''' </summary>
    Public Sub GravaItemPesquisa(ByVal byObjeto)
        Dim mySQL As New Recordset

        mySQL.Clear()
        mySQL.Add("Controle", "@Controle", TP.SemAspas)
        mySQL.Add("Comanda", pbComanda, TP.Numero)
        mySQL.Add("Mesa", pbMesa, TP.Numero)
        mySQL.Add("Produto", byObjeto.Codigo, TP.Numero)
        mySQL.Add("Quantidade", fNumero)
        mySQL.Add("ValorUnitario", byObjeto.ExPrecoVenda, TP.Numero)
        mySQL.Add("Data", "GETDATE()", TP.SemAspas)
        mySQL.Add("Vendedor", glVendedor)

        glCommander.AtribuirDataOperador(mySQL)

        Service.ExecuteServiceID("INSERT INTO Comanda " & mySQL.Insert(False), "GERAL", System.Guid.NewGuid, False, True)

        AtualizaNumero(0, True)
        AtualizaNumero(1, False)
        AtualizaTotal()
        AtualizaItens()
    End Sub

    ''' <summary>
    ''' The total is blanked when there is no order or glUF is "SC". Otherwise it shows with
    ''' grouping and two decimals, using the current culture's separators.
    ''' </summary>
    Public Sub AtualizaTotal()
        If pbComanda = 0 Or glUF = "SC" Then
            lblTotalOutLine.Text = ""
        Else
            lblTotalOutLine.Text = "R$ " & Format(RetornaValorTotalComanda(), "#,##0.00")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the item list from the database with one row per order line, then binds the
    ''' DataTable view to ListBoxComandaItens.
    ''' </summary>
    Public Sub AtualizaItens()
        Dim Item As New Recordset

        glSQL2 = ""
        ' The inner query lists the products on this order with one image each, taken as min over
        ' produtoarquivo rows of tipo 0. The path is prefixed with glCommander.Path\Imagens\, plus
        ' "tn_" when glUtilizarImagensProcessadas is on.
        glSQL2 = glSQL2 & "Select Produto.Medida, Codigo,Nome, ('" & glCommander.Path & "\Imagens\" & IIf(glUtilizarImagensProcessadas, "tn_", "") & "' + min(produtoarquivo.Arquivo)) as Arquivo, min(produtoarquivo.Tipo) as Tipo,min(produtoarquivo.Item) as Item, min(produtoarquivo.Controle) as ControleImage from produto "
        glSQL2 = glSQL2 & "inner join Comanda on Comanda.Produto = Produto.Codigo and (Comanda.Comanda > 0 and Comanda.Comanda = " & pbComanda & ") "

        glSQL2 = glSQL2 & "left join produtoarquivo "
        glSQL2 = glSQL2 & "on produto.codigo = produtoarquivo.produto and produtoarquivo.tipo = 0 "

        glSQL2 = glSQL2 & "group by Codigo, Nome, Produto.Medida "
        ' Columns come back as ready-made binding values: FontWeight is "Normal" or "ExtraBold"
        ' (combo lines), visibility is "Visible" or "Collapsed", and colours are hex strings.
        ' Quantidade and Valor count only the unpaid part (Quantidade − QuantidadePaga).
        glSQL1 = "Select P.Medida as Tamanho, Case When P.Medida = '' Then '#000000' Else Isnull(OA.CorBordaFaltaSabor, '#FF0000') End as CorBordaFaltaSabor, Comanda.Controle, Comanda.Comanda, Comanda.Produto, Convert(float, Comanda.Quantidade) - Convert(float, Comanda.QuantidadePaga) as Quantidade, Comanda.ValorUnitario, (Comanda.ValorUnitario * (Comanda.Quantidade - Comanda.QuantidadePaga)) as Valor, P.Nome, P.Arquivo, case IsNull(ComandaCombo.Descricao, '') when '' then 'Normal' else 'ExtraBold' END as FontWeight, "
        ' The origin order and table come from ComandaTransferencia, and are shown only when an
        ' origin order above 0 exists.
        glSQL1 = glSQL1 & "Case when Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) > 0 then 'Visible' else 'Collapsed' end as ComandaMesaOrigemVisibility, "
        glSQL1 = glSQL1 & "Isnull((Select ComandaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By ComandaOrigem), 0) as ComandaOrigem, "
        glSQL1 = glSQL1 & "Isnull((Select MesaOrigem From ComandaTransferencia Where ComandaTransferencia.ControleComanda = Comanda.Controle Group By MesaOrigem), 0) as MesaOrigem "
        glSQL1 = glSQL1 & "from Comanda "
        glSQL1 = glSQL1 & "Left Join ComandaCombo on ComandaCombo.ProdutoVinculado = Comanda.ProdutoCombo "
        glSQL1 = glSQL1 & "inner join (" & glSQL2 & ") as P on Comanda.Produto = P.Codigo  And Comanda.Comanda = " & pbComanda & " "

        'CARREGA TALVEZ FALTE SABORES PARA FECHAR O ITEM DA COMANDA
        glSQL1 = glSQL1 & "OUTER APPLY (Select Case When Tamanho > Qtde Then '#FF0000' else '#000000' End as CorBordaFaltaSabor "
        ' Sums the positive Qtde of tipo-1 observations for this line and compares the total with
        ' the product's Medida. With Medida 3, two flavours give a red border and three give
        ' black. With no observations OA is null, so the line is red, except that an empty Medida
        ' is always black.
        glSQL1 = glSQL1 & "From( "
        glSQL1 = glSQL1 & "Select Produto.Medida as Tamanho, Sum(Convert(Int, ComandaItemObservacao.Qtde)) as Qtde "
        glSQL1 = glSQL1 & "From ComandaItemObservacao "
        glSQL1 = glSQL1 & "Inner Join Comanda C ON C.Controle = ComandaItemObservacao.ControleComanda "
        glSQL1 = glSQL1 & "Inner Join Produto on Produto.Codigo = C.Produto "
        glSQL1 = glSQL1 & "where ControleComanda = Comanda.Controle And ComandaItemObservacao.Tipo = 1 And ComandaItemObservacao.Qtde > 0 "
        glSQL1 = glSQL1 & "Group By Produto.Medida "
        glSQL1 = glSQL1 & ") T) OA "
        ' The grouping repeats every selected expression, because each non-aggregated column must
        ' appear here.
        glSQL1 = glSQL1 & "Group by Comanda.Controle, Comanda.Comanda, Comanda.Produto, Convert(float, Comanda.Quantidade) - Convert(float, Comanda.QuantidadePaga), Comanda.ValorUnitario, (Comanda.ValorUnitario * (Comanda.Quantidade - Comanda.QuantidadePaga)), P.Nome, P.Arquivo, case IsNull(ComandaCombo.Descricao, '') when '' then 'Normal' else 'ExtraBold' END, Isnull(OA.CorBordaFaltaSabor, '#FF0000'), P.Medida "
        ' Lines with the highest Controle are listed first.
        glSQL1 = glSQL1 & "order by Comanda.Controle Desc "

        Item.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        ListBoxComandaItens.ItemsSource = Item.DataTable.DefaultView
    End Sub

End Class
