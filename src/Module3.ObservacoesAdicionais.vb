' Builds the plain-text blocks printed on order tickets sent to network printers: the item lines
' of a single order row, and the totals and observation footer of a delivery order.
' MontaImpressao_Item_Comanda and MontaObservacaoTeleEntrega read their data through
' Recordset.OpenService queries. Both hand each printable line to
' MontaAdicionaisObservacaoImpressaoTCPIP, which pads the quantity column and appends extras,
' notes and prices. Lines are joined with vbCrLf, separated by 48-dash rules and passed through
' MudaFonte_ESC_POS, CentralizarTexto and Justifica for font and layout. Module state is shared
' throughout: SQL goes into glSQL1 and glSQL2, the pending order number sits in pbComanda, and
' glUF and the glImprimir* flags decide which blocks appear.
Imports CentralCompumate.Net

Partial Module Module3

    ''' <summary>
    ''' Returns the footer for delivery order byComandaTeleEntrega. The totals part is built only
    ''' when glUF is not SC, and prints in this order: SUB TOTAL, payment-condition line, fixed
    ''' observation, delivery block with TOTAL GERAL, then the advance payment. After it come the
    ''' order note, preparation time, extras and payment forms. Example: items 100, a -10% condition
    ''' and a 5 fee give SUB TOTAL 100.00, DESCONTO 10.00, TELE ENTREGA 5.00 and TOTAL GERAL 95.00.
    ''' </summary>
    Public Function MontaObservacaoTeleEntrega(byFormaPgtoTeleEntrega As String, byAdicionaisTeleEntrega As String, byObservacaoTeleEntrega As String, byComandaTeleEntrega As Double, bySetor As Integer, byTempoPedido As Integer) As String

        Dim rsCondicoesPagamento As New Recordset
        Dim rsAdicionais As New Recordset
        Dim rsFormasPgto As New Recordset
        Dim rsComandaTeleEntrega As New Recordset
        Dim pbMontagem As String = ""
        Dim pbMontagemInicial As String = ""
        Dim pbIdentificadorSub As String = ""
        ' Holds the item total. The payment-condition amount is added to it for TOTAL GERAL and
        ' taken out again before the subtotal line is built.
        Dim pbTotalItens As Double

        If glUF <> "SC" Then
            Dim pbValorTeleEntrega As Double = 0
            Dim pbComplementoTeleEntrega As String = ""
            Dim pbComplementoTeleEntregaDecimal As Decimal = 0
            Dim pbValorCondicaoPgto As Decimal = 0
            Dim pbComplementoCondicaoPagamento As String = ""
            Dim pbValorComplementoCondicaoPagamento As Decimal = 0

            ' pbComanda is module-level state. It is filled from the argument only while it is
            ' still 0, so a value set earlier takes precedence for the item total. It is cleared
            ' again further down.
            If pbComanda = 0 Then pbComanda = byComandaTeleEntrega

            pbTotalItens = RetornaValorTotalComandaTeleEntrega(bySetor, pbComanda)

            ' Surcharge option linked through the Entrega column; only options with a positive
            ' value match. A match becomes both a ' + Nome (R$ x)' suffix for the delivery line
            ' and an amount added to the fee.
            glSQL1 = "select TouchTeleEntregaOpcoes.Nome, TouchTeleEntregaOpcoes.Valor "
            glSQL1 += "From ComandaTeleEntrega "
            glSQL1 += "inner join TouchTeleEntregaOpcoes on TouchTeleEntregaOpcoes.Codigo = ComandaTeleEntrega.Entrega and TouchTeleEntregaOpcoes.Valor > 0 "
            glSQL1 += "where ComandaTeleEntrega = " & byComandaTeleEntrega
            rsComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
            If Not rsComandaTeleEntrega.EOF Then
                pbComplementoTeleEntrega = " + " & rsComandaTeleEntrega.Fields("Nome") & " (R$ " & Format(rsComandaTeleEntrega.Fields("Valor"), "###,###,##0.00") & ")"
                pbComplementoTeleEntregaDecimal = rsComandaTeleEntrega.Fields("Valor")
            End If

            ' A percentage comes back only when exactly one payment code is given. Example: total
            ' 200 and -5 gives -10 and a new total of 190. The text reads 'DESCONTO: R$ 10.00'
            ' because Replace strips the minus sign.
            pbValorCondicaoPgto = VerificaValorCondicaoPgto(byFormaPgtoTeleEntrega)
            If pbValorCondicaoPgto <> 0 Then
                pbValorComplementoCondicaoPagamento = pbTotalItens * pbValorCondicaoPgto / 100
                pbTotalItens = pbTotalItens + pbValorComplementoCondicaoPagamento
                If pbValorCondicaoPgto < 0 Then
                    pbComplementoCondicaoPagamento = "DESCONTO: "
                Else
                    pbComplementoCondicaoPagamento = "ACRESCIMO: "
                End If
                pbComplementoCondicaoPagamento = pbComplementoCondicaoPagamento & "R$ " & Format(pbValorComplementoCondicaoPagamento, "###,###,##0.00").Replace("-", "")
                pbComplementoCondicaoPagamento = MudaFonte_ESC_POS(CentralizarTexto(pbComplementoCondicaoPagamento, 48, False), True, True, False, False)
            End If

            ' Main delivery option, linked through the TeleEntrega column; Total is quantity times
            ' unit value. Example: 2 x 3.50 plus a 1.00 surcharge makes an 8.00 fee, unless
            ' VerificaEntregaFreteGratis reports free delivery, which forces 0.
            glSQL1 = "select ComandaTeleEntrega.QtdeTeleEntrega, TouchTeleEntregaOpcoes.Nome, TouchTeleEntregaOpcoes.Valor, "
            glSQL1 += "ComandaTeleEntrega.QtdeTeleEntrega * TouchTeleEntregaOpcoes.Valor as Total "
            glSQL1 += "From ComandaTeleEntrega "
            glSQL1 += "inner join TouchTeleEntregaOpcoes on TouchTeleEntregaOpcoes.Codigo = ComandaTeleEntrega.TeleEntrega "
            glSQL1 += "where ComandaTeleEntrega = " & byComandaTeleEntrega
            rsComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
            If Not rsComandaTeleEntrega.EOF Then
                ' A row with an empty name adds no delivery block and no 'SUB ' prefix.
                If rsComandaTeleEntrega.Fields("Nome") <> "" Then
                    If VerificaEntregaFreteGratis(byComandaTeleEntrega) Then
                        pbValorTeleEntrega = 0
                    Else
                        pbValorTeleEntrega = rsComandaTeleEntrega.Fields("Total") + pbComplementoTeleEntregaDecimal
                    End If
                    pbMontagemInicial = StrDup(48, "-") & vbCrLf

                    ' The quantity column is the quantity's digit count plus 3 for ' x ', and the
                    ' line width is 37. Passing a nonzero order number makes the callee print the
                    ' fee as the line value.
                    pbMontagemInicial = pbMontagemInicial & MontaAdicionaisObservacaoImpressaoTCPIP(rsComandaTeleEntrega.Fields("QtdeTeleEntrega"), rsComandaTeleEntrega.Fields("Nome") + pbComplementoTeleEntrega, Len((rsComandaTeleEntrega.Fields("QtdeTeleEntrega")).ToString) + 3, "", "", rsComandaTeleEntrega.RecordCount, 37, pbValorTeleEntrega, byComandaTeleEntrega)
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TELE ENTREGA: R$ " & Format(pbValorTeleEntrega, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf
                    ' TOTAL GERAL uses the condition-adjusted item total plus the fee.
                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TOTAL GERAL: R$ " & Format(pbTotalItens + pbValorTeleEntrega, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf

                    ' 'SUB ' turns the later TOTAL line into SUB TOTAL whenever a TOTAL GERAL line
                    ' is also printed.
                    pbIdentificadorSub = "SUB "

                End If

            Else

                ' With no main delivery row, the Entrega surcharge alone is shown as a one-unit
                ' item. Mid from position 3 drops the leading ' +' of the suffix.
                If pbComplementoTeleEntrega <> "" Then
                    pbComplementoTeleEntrega = Mid(pbComplementoTeleEntrega, 3)
                    pbMontagemInicial = StrDup(48, "-") & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & MontaAdicionaisObservacaoImpressaoTCPIP(1, pbComplementoTeleEntrega, 4, "", "", 1, 37, pbComplementoTeleEntregaDecimal, byComandaTeleEntrega)
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf

                    If VerificaEntregaFreteGratis(byComandaTeleEntrega) Then
                        pbValorTeleEntrega = 0
                    Else
                        pbValorTeleEntrega = pbComplementoTeleEntregaDecimal
                    End If

                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TELE ENTREGA: R$ " & Format(pbValorTeleEntrega, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TOTAL GERAL: R$ " & Format(pbTotalItens + pbValorTeleEntrega, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf

                    pbIdentificadorSub = "SUB "

                ElseIf pbComplementoCondicaoPagamento <> "" Then
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TOTAL GERAL: R$ " & Format(pbTotalItens, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    pbIdentificadorSub = "SUB "
                End If

            End If

            If pbComplementoCondicaoPagamento <> "" Then
                ' Reverts the condition adjustment so the subtotal shows the plain item sum; for
                ' example, 190 goes back to 200.
                pbTotalItens = pbTotalItens + (pbValorComplementoCondicaoPagamento * -1)
            End If

            pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
            pbMontagem = pbMontagem & MudaFonte_ESC_POS(CentralizarTexto(pbIdentificadorSub & "TOTAL: R$ " & Format(pbTotalItens, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf

            ' Cleared after use so the next call takes its order number from the argument.
            pbComanda = 0

            ' The discount or surcharge line prints right after the subtotal.
            If pbComplementoCondicaoPagamento <> "" Then
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf & pbComplementoCondicaoPagamento & vbCrLf
            End If

            If glObservacaoFixaConferencia <> "" Then
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
                pbMontagem = pbMontagem & MudaFonte_ESC_POS(Justifica(glObservacaoFixaConferencia, 48, 0, 0, 0, ""), True, False, False, False) & vbCrLf
            End If

            ' The delivery and TOTAL GERAL block built earlier is appended only now, so it prints
            ' after the fixed observation.
            pbMontagem = pbMontagem & pbMontagemInicial

            glSQL1 = "select ValorAdiantamento "
            glSQL1 += "From ComandaTeleEntrega "
            glSQL1 += "where ComandaTeleEntrega = " & byComandaTeleEntrega
            rsComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)

            If Not rsComandaTeleEntrega.EOF Then
                If rsComandaTeleEntrega.Fields("ValorAdiantamento") > 0 Then

                    ' pbMontagemInicial is reused here for the advance-payment block.
                    pbMontagemInicial = StrDup(48, "-") & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("ADIANTAMENTO: R$ " & Format(rsComandaTeleEntrega.Fields("ValorAdiantamento"), "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    pbMontagemInicial = pbMontagemInicial & StrDup(48, "-") & vbCrLf

                    Dim pbTotalSubtraido As Decimal

                    ' pbTotalItens is unadjusted at this point, so the condition amount is added
                    ' back in. Example: items 100, a -10 condition, fee 5 and advance 50 give 105
                    ' - 50 - 10 = 45 to pay. With an advance of 120 the result is -25, printed as
                    ' 25 change.
                    pbTotalSubtraido = (pbTotalItens + pbValorTeleEntrega) - rsComandaTeleEntrega.Fields("ValorAdiantamento") + pbValorComplementoCondicaoPagamento
                    If pbTotalSubtraido >= 0 Then
                        pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TOTAL A PAGAR: R$ " & Format(pbTotalSubtraido, "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    Else
                        pbMontagemInicial = pbMontagemInicial & MudaFonte_ESC_POS(CentralizarTexto("TROCO/DEVOLVER: R$ " & Format(Math.Abs(pbTotalSubtraido), "#,##0.00"), 48, False), True, True, False, False) & vbCrLf
                    End If

                    pbMontagem = pbMontagem & pbMontagemInicial

                End If
            End If

        End If

        ' The order note and preparation time are added only when glImprimirOBSTeleEntregaNoSetor
        ' is off. These and the extras and payment-form sections apply whatever glUF is.
        If Not glImprimirOBSTeleEntregaNoSetor Then
            If byObservacaoTeleEntrega <> "" Then
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
                pbMontagem = pbMontagem & MudaFonte_ESC_POS(Justifica("OBSERVAÇÃO: " & byObservacaoTeleEntrega, 48, 0, 0, 0, "") & vbCrLf, glImprimirObsNegrito, False, False, False)
            End If

            ' Prints only for a positive preparation time; Trim turns the integer into text and
            ' the comparison converts it back to a number.
            If Trim(byTempoPedido) > 0 Then
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
                pbMontagem = pbMontagem & Justifica("TEMPO MÉDIO DE PREPARO: " & MudaFonte_ESC_POS(byTempoPedido & " minutos", True, False, False, False), 48, 0, 0, 0, "") & vbCrLf
            End If
        End If

        If byAdicionaisTeleEntrega <> "" Then
            Dim pbVetor() As String
            Dim pbPrevisao As String
            Dim pbConta As Integer

            ' Codes arrive as a comma-separated list; an empty first element skips the whole
            ' block.
            pbVetor = Split(byAdicionaisTeleEntrega, ",")
            If pbVetor(0) <> "" Then
                pbPrevisao = ""
                pbConta = 0
                For Each pbCodigo As String In pbVetor
                    glSQL2 = "select Nome from TouchTeleEntregaOpcoes where Codigo = " & Val(pbCodigo)
                    rsAdicionais.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
                    If pbPrevisao = "" Then
                        ' Each extra's quantity is looked up by its 0-based position pbConta in
                        ' the list. Example: codes '4,9' give 'Extra(s): A(q0), B(q1)', where q0
                        ' and q1 are the quantities for positions 0 and 1.
                        pbPrevisao = "Extra(s): " & rsAdicionais.Fields("Nome") & "(" & RetornaQtdeAdicionaisExtras(byComandaTeleEntrega, pbConta) & ")"
                    Else
                        pbPrevisao = pbPrevisao & ", " & rsAdicionais.Fields("Nome") & "(" & RetornaQtdeAdicionaisExtras(byComandaTeleEntrega, pbConta) & ")"
                    End If
                    pbConta += 1
                Next
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
                pbMontagem = pbMontagem & Justifica(pbPrevisao, 48, 0, 0, 0, "") & vbCrLf
            End If
        End If

        If byFormaPgtoTeleEntrega <> "" Then
            Dim pbVetor() As String
            Dim pbPrevisao As String

            ' Payment forms follow the same pattern: each code's name is joined after 'Forma(s)
            ' Pgto: ', with no quantities.
            pbVetor = Split(byFormaPgtoTeleEntrega, ",")
            If pbVetor(0) <> "" Then
                pbPrevisao = ""
                For Each pbCodigo As String In pbVetor
                    glSQL2 = "select Nome from TouchTeleEntregaOpcoes where Codigo = " & Val(pbCodigo)
                    rsFormasPgto.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
                    If pbPrevisao = "" Then
                        pbPrevisao = "Forma(s) Pgto: " & rsFormasPgto.Fields("Nome")
                    Else
                        pbPrevisao = pbPrevisao & ", " & rsFormasPgto.Fields("Nome")
                    End If
                Next
                pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
                pbMontagem = pbMontagem & Justifica(pbPrevisao, 48, 0, 0, 0, "") & vbCrLf
            End If
        End If

        Return pbMontagem

    End Function

    ''' <summary>
    ''' Returns the percentage Valor of a Tipo = 2 option. It returns 0 when the list is empty,
    ''' holds more than one code, or the code matches nothing. Val turns a non-numeric code into 0.
    ''' </summary>
    Private Function VerificaValorCondicaoPgto(byCondicoesPgto As String) As Decimal
        VerificaValorCondicaoPgto = 0
        If byCondicoesPgto = "" Then Exit Function
        Dim pbOpcoes() As String
        pbOpcoes = byCondicoesPgto.Split(",")
        If pbOpcoes.Count() > 1 Then
            ' SE HOUVER MAIS DE UMA OPÇÃO DE CONDIÇÃO DE PAGAMENTO, SAIMOS DA FUNÇÃO POIS NESTE CASO, DEVE-SE USAR SOMENTE O VALOR TOTAL DO PEDIDO
            Exit Function
        End If
        Dim rsCondicoesPagamento As New Recordset
        Dim pbSQL As String
        pbSQL = $"SELECT Valor FROM TouchTeleEntregaOpcoes WHERE Tipo = 2 AND Codigo = {Val(pbOpcoes(0))}"
        rsCondicoesPagamento.OpenService(pbSQL, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
        If rsCondicoesPagamento.EOF Then
            ' SE NÃO HOUVER CONDIÇÃO DE PAGAMENTO, RETORNA 0
            Exit Function
        End If
        VerificaValorCondicaoPgto = rsCondicoesPagamento.Fields("Valor")
    End Function

    ''' <summary>
    ''' Builds a full ticket for one order row (Controle), limited to products mapped to bySetor on
    ''' this terminal. The ticket holds an optional title, a header with table and order number, one
    ''' block per row, a dash rule and a footer stamped with the current time. If the query finds
    ''' nothing, only vbCrLf is returned.
    ''' </summary>
    Public Function MontaImpressao_Item_Comanda(byComandaControle As Double, bySetor As Integer) As String
        Dim rsComandaItens As New Recordset
        Dim pbMontagem As String = ""
        Dim pbQtdeDigitos As Double = 0
        ' Correlated subquery that concatenates the row's observations with FOR XML PATH; STUFF
        ' then removes the leading ', '. Type 1 observations read 'qty x Nome', and ISNULL yields
        ' '' when there are none.
        glSQL2 = "isnull((select stuff(( select ', ' + Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + touchObservacao.Nome else touchObservacao.Nome end "
        glSQL2 = glSQL2 & "from Comanda C "
        glSQL2 = glSQL2 & "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL2 = glSQL2 & "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
        glSQL2 = glSQL2 & "where C.Controle = Comanda.Controle "
        glSQL2 = glSQL2 & "for xml path ('') ), 1, 2, '')), '') "
        glSQL1 = "select Produto.Nome as Item, Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Convert(float,Comanda.Quantidade) - Convert(float,Comanda.QuantidadePaga) as Quantidade, "
        ' Value of the unpaid quantity, extras included. Example: quantity 3 with 1 paid, unit
        ' price 10, and one observation worth 2 with Qtde 1 give 2*2 + 2*10 = 24.
        glSQL1 = glSQL1 & "((ISNULL(SUM(Isnull(ComandaItemObservacao.ValorSomSub, 0) * Isnull(ComandaItemObservacao.Qtde, 0)),0) * (Quantidade - QuantidadePaga)) + ((quantidade - QuantidadePaga) * valorunitario)) as ValorUnitario , "
        glSQL1 = glSQL1 & "Comanda.Encerrada, Comanda.Data, case isnull(Comanda.Observacao,'') when '' then '' else CHAR(13)+CHAR(10) + Comanda.Observacao end as Observacao, "
        ' The observation list is embedded twice so a CRLF is prefixed only when the list is not
        ' empty.
        glSQL1 = glSQL1 & "case " & glSQL2 & " when '' then '' else CHAR(13)+CHAR(10) + " & glSQL2 & " end as Adicionais "
        glSQL1 = glSQL1 & ",TouchSetorProduto.Setor, Comanda.SequencialDia "
        glSQL1 = glSQL1 & "from Comanda "
        glSQL1 = glSQL1 & "inner Join Produto on Produto.Codigo = Comanda.Produto "
        glSQL1 = glSQL1 & "left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & glTerminal & " "
        glSQL1 = glSQL1 & "left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL1 = glSQL1 & "left join ComandaTeleEntrega on ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda "
        glSQL1 = glSQL1 & "where Comanda.Controle = " & byComandaControle & " "
        ' Setor comes from TouchSetorProduto, so rows of products without a mapping for glTerminal
        ' are filtered out.
        glSQL1 = glSQL1 & "and Setor = " & bySetor & " "
        glSQL1 = glSQL1 & "group by Comanda.Controle, Produto.Nome, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Encerrada, Comanda.Data, Comanda.Observacao, TouchSetorProduto.Setor, Comanda.SequencialDia "
        rsComandaItens.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        If Not rsComandaItens.EOF Then
            If glImprimirTituloCabecalhoTCPIP Then
                pbMontagem = pbMontagem & MontaTituloCabecalhoImpressaoTCPIP(bySetor)
            End If
            pbMontagem = pbMontagem & MontaCabecalhoImpressaoTCPIP(rsComandaItens.Fields("Mesa"), rsComandaItens.Fields("Comanda"))
            ' The first pass finds the widest quantity text so every line aligns. For example,
            ' quantities 2 and 12.5 give 4, plus 3 for ' x ' makes 7.
            While Not rsComandaItens.EOF
                If Len((rsComandaItens.Fields("Quantidade")).ToString) > pbQtdeDigitos Then pbQtdeDigitos = Len((rsComandaItens.Fields("Quantidade")).ToString)
                rsComandaItens.MoveNext()
            End While
            pbQtdeDigitos = pbQtdeDigitos + 3
            rsComandaItens.MoveFirst()
            While Not rsComandaItens.EOF
                ' Width and order number are left at their defaults, so prices appear only when
                ' glImprimirValoresETotais is set.
                pbMontagem = pbMontagem & MontaAdicionaisObservacaoImpressaoTCPIP(rsComandaItens.Fields("Quantidade"), rsComandaItens.Fields("Item"), pbQtdeDigitos, rsComandaItens.Fields("Adicionais"), rsComandaItens.Fields("Observacao"), rsComandaItens.RecordCount, , rsComandaItens.Fields("ValorUnitario"), , rsComandaItens.Fields("SequencialDia"))

                ' Adds a blank line between items when there are several; the final one is trimmed
                ' below, before the dash rule.
                If rsComandaItens.RecordCount > 1 Then pbMontagem = pbMontagem & vbCrLf
                rsComandaItens.MoveNext()
            End While
            If rsComandaItens.RecordCount > 1 Then
                If Right(pbMontagem, 2) = vbCrLf Then pbMontagem = Left(pbMontagem, Len(pbMontagem) - 2)
            End If
            pbMontagem = pbMontagem & StrDup(48, "-") & vbCrLf
            rsComandaItens.MoveFirst()
            pbMontagem = pbMontagem & MontaRodapeImpressaoTCPIP(DateTime.Now, bySetor, 0)
        End If
        Return pbMontagem & vbCrLf
    End Function

    ''' <summary>
    ''' Formats one item: the padded quantity and ' x ', an optional '(sequence)' prefix, the item
    ''' name and an optional price. The extras and note lines follow, each passed through
    ''' MudaFonte_ESC_POS with its own bold flag. byQtdeDigitos is the quantity column width and is
    ''' passed on to Justifica.
    ''' </summary>
    Public Function MontaAdicionaisObservacaoImpressaoTCPIP(byQtde As Double, byItem As String, byQtdeDigitos As Integer, byAdicionais As String, byObs As String, Optional byRecords As Integer = 1, Optional byQtdeCaracteresPorLinha As Integer = 48, Optional byValorUnitario As Double = 0, Optional byComandaTeleEntrega As Double = 0, Optional bySequencialDia As Integer = 0, Optional byUnidade As String = "", Optional byQuebrarLinhaTotalItem As Boolean = False, Optional byValorProduto As Double = 0) As String

        Dim pbMontagem As String
        Dim pbSequencial As String = ""
        Dim pbPrevisao As String = ""

        If byUnidade <> "" Then
            ' A unit only widens the quantity column by its length plus one; the unit text itself
            ' is not printed here.
            byQtdeDigitos += byUnidade.Length + 1
        End If

        Dim pbValorUnitario As String = ""

        ' Vamos calcular a quantidade de espaços que precisamos antes do "x" dependendo da quantidade que está a ser impressa
        Dim pbMaxDigitosQtde As Integer = byQtdeDigitos - 3
        ' Example: byQtdeDigitos 7 and quantity 2 give 4 - 1 = 3 spaces, so '2', three spaces and
        ' ' x ' line up with a four-digit quantity.
        Dim pbNecessarioEspacos As Integer = pbMaxDigitosQtde - Len(byQtde.ToString)

        ' Validar se pbNecessarioEspacos ficou negativo.
        ' Se ficar negativo substituimos para 0
        If pbNecessarioEspacos < 0 Then
            pbNecessarioEspacos = 0
        End If

        Dim pbQtdeMonta As String = byQtde & StrDup(pbNecessarioEspacos, " ") + " x "

        If glUF = "SC" Then byQtdeCaracteresPorLinha = 48

        ' ENTREGAS E TAXAS NÃO TÊM QUANTIDADE/VALOR UNITARIO
        If byQtde = 0 And byValorUnitario = 0 Then
            ' Delivery and fee lines carry no quantity or unit price. The prefix becomes 'Entrega:
            ' ', whose 9 characters replace the quantity column, and the line is 5 characters
            ' narrower.
            pbQtdeMonta = "Entrega: "
            byQtdeDigitos = 9 ' NÃO UTILIZA O 0 x, VAI DIRETO O "Entrega: "
            byQtdeCaracteresPorLinha = byQtdeCaracteresPorLinha - 5
        End If

        If bySequencialDia > 0 And glImprimirSequencialDia And glUF <> "SC" Then
            pbSequencial = "(" & bySequencialDia & ")"
        End If

        ' Prices print for delivery orders or when glImprimirValoresETotais is set, but never in
        ' SC. Normally the value goes to Justifica on the same line. With byQuebrarLinhaTotalItem
        ' the width returns to 48 and the value gets its own line after the note.
        If (byComandaTeleEntrega > 0 Or glImprimirValoresETotais) And glUF <> "SC" Then
            Dim pbRsComandaTeleEntrega As New Recordset

            If byQuebrarLinhaTotalItem = False Then
                pbValorUnitario = "R$ " & Format(byValorUnitario, "#,##0.00")
            Else
                byQtdeCaracteresPorLinha = 48
            End If

            ' Verificar se veio valor de produto para impressão
            If byValorProduto > 0 Then
                ' byValorProduto puts the product price in brackets after the name, separate from
                ' the line value.
                pbPrevisao = pbQtdeMonta & Trim(Justifica(pbSequencial & byItem + " (R$ " & Format(byValorProduto, "#,##0.00") & ")" & "", byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, pbValorUnitario))
            Else
                pbPrevisao = pbQtdeMonta & Trim(Justifica(pbSequencial & byItem & "", byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, pbValorUnitario))
            End If
        Else
            pbPrevisao = pbPrevisao & pbQtdeMonta & Trim(Justifica(pbSequencial & byItem & "", byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, ""))
        End If

        pbMontagem = pbPrevisao

        pbMontagem = MudaFonte_ESC_POS(pbMontagem, glImprimirItensNegrito, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura, False) & vbCrLf

        If byAdicionais <> "" Then
            Dim pbMontaAdicionais As String = ""

            If glUtilizarProdutoComAreas Or glImprimirAdicionaisNovaLinha Then
                Dim pbPartesAdicionais() As String
                ' CRLFs are stripped and the text is split on the literal characters '\n\n', which
                ' VB strings do not treat as escapes; each part goes on its own line. The last
                ' CRLF is then removed so the shared CRLF below ends the block.
                pbPartesAdicionais = Split(Replace(byAdicionais, vbCrLf, ""), "\n\n")
                For Each pbPartePeloProdutoComArea As String In pbPartesAdicionais
                    pbMontaAdicionais = pbMontaAdicionais & Justifica(pbPartePeloProdutoComArea, byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, "") & vbCrLf
                Next
                pbMontaAdicionais = Left(pbMontaAdicionais, Len(pbMontaAdicionais) - 2)
            Else
                ' Otherwise all extras go into one bracketed string, indented by the quantity
                ' column width.
                pbMontaAdicionais = Justifica(StrDup(byQtdeDigitos, " ") & "(" & Replace(byAdicionais, vbCrLf, "") & ")", byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, "")
            End If

            pbMontagem = pbMontagem & MudaFonte_ESC_POS(pbMontaAdicionais, glImprimirAdicionaisNegrito, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura, False) & vbCrLf
        End If
        If byObs <> "" Then
            Dim pbOBS As String
            ' Note lines use the same width and column as the item line, with an 'OBS.: ' prefix.
            pbOBS = Justifica("OBS.: " & Replace(byObs, vbCrLf, ""), byQtdeCaracteresPorLinha, 0, 0, byQtdeDigitos, "")
            pbMontagem = pbMontagem & MudaFonte_ESC_POS(pbOBS, glImprimirObsNegrito, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura, False) & vbCrLf
        End If

        If (byComandaTeleEntrega > 0 Or glImprimirValoresETotais) And glUF <> "SC" Then
            If byQuebrarLinhaTotalItem = True Then
                pbValorUnitario = "R$ " & Format(byValorUnitario, "#,##0.00")
                If glImprimirItensComDuplaLargura Then
                    ' The value is right-aligned to 24 columns when double width is on and to 48
                    ' otherwise. For example, 'R$ 12.50' (8 characters) gets 16 spaces in double
                    ' width.
                    pbMontagem = pbMontagem & MudaFonte_ESC_POS(StrDup(24 - Len(pbValorUnitario), " ") & pbValorUnitario, glImprimirObsNegrito, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura, False) & vbCrLf
                Else
                    pbMontagem = pbMontagem & MudaFonte_ESC_POS(StrDup(48 - Len(pbValorUnitario), " ") & pbValorUnitario, glImprimirObsNegrito, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura, False) & vbCrLf
                End If
            End If
        End If

        Return pbMontagem

    End Function

End Module
