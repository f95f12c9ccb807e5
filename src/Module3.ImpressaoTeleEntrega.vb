' Builds the text of one delivery-order ticket for a 48-column network printer and returns it as a
' string, mixing plain lines with font changes from MudaFonte_ESC_POS. The function first loads
' the order's item rows, then stacks sections in a fixed order: blank lead-in lines, delivery
' type, header, customer and address, items, totals, notes, delivery date and footer. Conference
' mode (byConferencia) changes which sections appear and where the customer data comes from. It
' reads and then clears the module-level address code
' pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar, so a value set before the call is used for
' one ticket only. It also overwrites the shared glSQL1 text.
Imports CentralCompumate.Net

Partial Module Module3

    ''' <summary>
    ''' A byTerminal of 0 means the current glTerminal. A nonzero bySetor2 switches to the
    ''' complementary-sector ticket: rows are filtered only by Setor2, and the Status and bySetor
    ''' filters are dropped. If no rows match, the result is a single line break.
    ''' </summary>
    Public Function MontaImpressao_ImpressoraTCPIP_TeleEntrega(byComandaTeleEntrega As Double, bySetor As Integer, byStatus As String, Optional byConferencia As Boolean = False, Optional bySetor2 As Integer = 0, Optional byTerminal As Double = 0) As String
        Dim rsComanda As New Recordset
        Dim byRetorno As String = ""
        Dim LarguraColunaQuantidade As Double = 0
        Dim TotalGeral As Double = 0
        Dim lgU As Integer
        Dim lgI As Integer
        Dim sqlStringTmp As String

        If byTerminal = 0 Then
            byTerminal = glTerminal
        End If

        ' The first seven characters of the shared query text are skipped, so its select list
        ' follows the DataEntregar column added here. A missing delivery date becomes 1900-01-01,
        ' which later selects the summary header.
        glSQL1 = "Select Isnull(ComandaTeleEntrega.DataEntregar, '1900-01-01 00:00') as DataEntregar, " & Mid(MontaRetornaSqlImprimirComanda(False, byTerminal), 8) & " Comanda.Comanda = " & byComandaTeleEntrega
        ' byStatus is pasted into the IN list as it stands, so it must already be SQL list text
        ' such as "1,2". Example: bySetor=3 and bySetor2=0 filters on Status and Setor = 3, while
        ' bySetor2=5 filters only on Setor2 = 5.
        If bySetor2 = 0 Then
            glSQL1 = glSQL1 & " and Status IN (" & byStatus & ") "
        End If
        If bySetor <> 0 And bySetor2 = 0 Then
            glSQL1 = glSQL1 & "and Setor = " & bySetor & " "
        ElseIf bySetor2 <> 0 Then
            glSQL1 = glSQL1 & "and Setor2 = " & bySetor2 & " "
        End If
        glSQL1 = glSQL1 & "group by Comanda.Controle, Produto.Nome, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Encerrada, Comanda.Data, Comanda.Observacao, TouchSetorProduto.Setor, ComandaTeleEntrega.Observacao, ComandaTeleEntrega.Entrega, ComandaTeleEntrega.Adicionais, ComandaTeleEntrega.Cliente, ComandaTeleEntrega.FormaPgto, Comanda.SequencialDia, ComandaTeleEntrega.DataEntregar, ComandaTeleEntrega.TempoPedido, Produto.Unidade, Produto.BalancaTipo "
        glSQL1 = glSQL1 & "Order By Comanda.Data, Comanda.Comanda, Comanda.Controle "
        ' The header sections below read Mesa, Comanda and Cliente from the first row, so the
        ' cursor must stay there until the item loop.
        rsComanda.OpenService(glSQL1, "Comanda", "GERAL")
        If rsComanda.EOF = False Then

            For lgU = 1 To glAvancarCabecalhoLinhas
                byRetorno = byRetorno & vbCrLf
            Next lgU

            If bySetor2 <> 0 Then
                byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                byRetorno = byRetorno & MudaFonte_ESC_POS(CentralizarTexto("SETOR COMPLEMENTAR", 24), True, True, True) & vbCrLf
            End If

            Dim byEntrega As String
            Dim rsEntrega As Recordset
            Dim sqlStringTeleEntrega As String

            ' The delivery-type line is printed only outside conference mode, when the flag is on
            ' and glUF is not "SC". In the SQL, the price text swaps '.' and ',' through a
            ' temporary ';', so 12.50 prints as "(R$ 12,50)". A price of zero or less shows the
            ' name only.
            If glImprimirTipoEntregaTeleEntregaNoSetor And byConferencia = False And glUF <> "SC" Then
                rsEntrega = New Recordset
                sqlStringTeleEntrega = "Select TouchTeleEntregaOpcoes.Codigo, case when TouchTeleEntregaOpcoes.Valor > 0 then TouchTeleEntregaOpcoes.Nome + ' (R$ ' + Replace(Replace(Replace(Convert(varchar(1000), TouchTeleEntregaOpcoes.Valor), '.', ';'), ',', '.'), ';', ',') + ')' else TouchTeleEntregaOpcoes.Nome end as Nome "
                sqlStringTeleEntrega = sqlStringTeleEntrega & "From TouchTeleEntregaOpcoes "
                sqlStringTeleEntrega = sqlStringTeleEntrega & "Inner Join ComandaTeleEntrega on ComandaTeleEntrega.Entrega = TouchTeleEntregaOpcoes.Codigo "
                sqlStringTeleEntrega = sqlStringTeleEntrega & "where Tipo = 0 and ComandaTeleEntrega.ComandaTeleEntrega = " & byComandaTeleEntrega
                rsEntrega.OpenService(sqlStringTeleEntrega, "TouchTeleEntregaOpcoes")
                If rsEntrega.EOF = False Then
                    byEntrega = StrDup(48, "-") & vbCrLf
                    ' byEntrega already starts with its own dashed rule, so with bold on, both the
                    ' rule and the name are wrapped in the bold change.
                    byEntrega = byEntrega & CentralizarTexto(Justifica("Entrega: " & rsEntrega.Fields("Nome"), 48), 48)
                    If glImprimirItensNegrito Then
                        byRetorno = byRetorno & MudaFonte_ESC_POS(byEntrega, True, False) & vbCrLf
                    Else
                        byRetorno = byRetorno & byEntrega & vbCrLf
                    End If
                End If
            End If

            If byComandaTeleEntrega > 0 Then
                ' The 1900 date comes from the ISNULL in the main query and means no delivery date
                ' was set. Such orders get only the centred "(CONFERENCIA - RESUMO)" banner
                ' instead of the full delivery header.
                If Format(rsComanda.Fields("DataEntregar"), "dd/MM/yyyy") = "01/01/1900" Then
                    byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                    byRetorno = byRetorno & MudaFonte_ESC_POS(CentralizarTexto("(CONFERENCIA - RESUMO)", 48), True, True, False) & vbCrLf
                Else
                    byRetorno = byRetorno & MontaCabecalhoTeleEntrega(byConferencia, byComandaTeleEntrega)
                End If
            End If

            If glImprimirTituloCabecalhoTCPIP Then
                byRetorno = byRetorno & MontaTituloCabecalhoImpressaoTCPIP(bySetor)
            End If

            byRetorno = byRetorno & MontaCabecalhoImpressaoTCPIP(rsComanda.Fields("Mesa"), rsComanda.Fields("Comanda"))

            Dim byFone As String
            Dim byEndereco As String

            ' Conference tickets always print the customer block. Other tickets print it only when
            ' the setting is on and glUF is not "SC".
            If (glImprimirClienteTeleEntregaNoSetor = True And byConferencia = False And glUF <> "SC") Or byConferencia = True Then
                rsEntrega = New Recordset

                ' When the module-level address code is 0, it is first filled from the order's own
                ' Endereco column. The code then decides below whether the address comes from the
                ' Endereco table (code above 0) or from the customer record.
                If pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = 0 Then
                    Dim rsTmp = New Recordset
                    sqlStringTmp = String.Format("SELECT Endereco FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = {0}", byComandaTeleEntrega)
                    rsTmp.OpenService(sqlStringTmp, "ComandaTeleEntrega")
                    If Not rsTmp.EOF Then
                        pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = rsTmp.Fields("Endereco")
                    End If
                End If

                ' A name typed on the order takes precedence over the registered customer's name.
                sqlStringTeleEntrega = "Select Case When ComandaTeleEntrega.Nome <> '' then ComandaTeleEntrega.Nome Else Isnull(Forcli.Nome, '') END as NomeCliente, "
                If pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar > 0 Then
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Isnull(Endereco.Endereco, '') as Endereco, Isnull(Endereco.NumeroEndereco, '') as NumeroEndereco, Isnull(Endereco.Bairro, '') as Bairro, Isnull(Endereco.EnderecoComplemento, '') as EnderecoComplemento, Isnull(Endereco.Fone, '') as Fone, "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Isnull(Endereco.CodigoCidade, 0) as CodigoCidade, Isnull(Endereco.Cidade, '') as Cidade, Isnull(Endereco.UF, '') as UF "
                Else
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Isnull(Forcli.Endereco, '') as Endereco, Isnull(Forcli.NumeroEndereco, '') as NumeroEndereco, Isnull(Forcli.Bairro, '') as Bairro, Isnull(Forcli.EnderecoComplemento, '') as EnderecoComplemento, Isnull(Forcli.Fone, '') as Fone, "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Isnull(Forcli.CodigoCidade, 0) as CodigoCidade, Isnull(Forcli.Cidade, '') as Cidade, Isnull(Forcli.UF, '') as UF "
                End If
                ' Documento is selected only in conference mode, and it is read further down only
                ' under the same condition.
                If byConferencia = True Then
                    sqlStringTeleEntrega = sqlStringTeleEntrega & ", ISNULL(Forcli.Documento, '') as Documento "
                End If
                sqlStringTeleEntrega = sqlStringTeleEntrega & "From ComandaTeleEntrega "
                If byConferencia = True Then
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Left Join Forcli on Forcli.Codigo = ComandaTeleEntrega.Cliente "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Left Join Endereco on Endereco.Forcli = ComandaTeleEntrega.Cliente and Endereco.Forcli = " & rsComanda.Fields("Cliente") & " and Endereco.Codigo = " & pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar & " "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "where ComandaTeleEntrega.ComandaTeleEntrega = " & byComandaTeleEntrega & " "
                    ' In conference mode the order row must also match by customer code, or by the
                    ' name held in pbNomeVemBuscarTeleEntrega. Single quotes in that name are
                    ' doubled for the SQL literal.
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "And (ComandaTeleEntrega.Cliente = " & rsComanda.Fields("Cliente") & " Or ComandaTeleEntrega.Nome = '" & Replace(pbNomeVemBuscarTeleEntrega, "'", "''") & "') "
                Else
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Left Join Forcli on Forcli.Codigo = ComandaTeleEntrega.Cliente and ComandaTeleEntrega.Cliente = " & rsComanda.Fields("Cliente") & " "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "Left Join Endereco on Endereco.Forcli = ComandaTeleEntrega.Cliente and Endereco.Forcli = " & rsComanda.Fields("Cliente") & " and Endereco.Codigo = " & pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar & " "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "where ComandaTeleEntrega.ComandaTeleEntrega = " & byComandaTeleEntrega
                End If
                ' The address code is cleared once it has been written into the SQL, so the next
                ' ticket does not reuse it.
                pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = 0
                rsEntrega.OpenService(sqlStringTeleEntrega, "ComandaTeleEntrega")
                If rsEntrega.EOF = False Then
                    ' The phone number is appended after the name only when it is not empty.
                    If rsEntrega.Fields("Fone") <> "" Then
                        byFone = "CLIENTE/FONE: "
                        byRetorno = byRetorno & Justifica(byFone & rsEntrega.Fields("NomeCliente") & " - " & rsEntrega.Fields("Fone"), 48) & vbCrLf
                    Else
                        byFone = "CLIENTE: "
                        byRetorno = byRetorno & Justifica(byFone & rsEntrega.Fields("NomeCliente"), 48) & vbCrLf
                    End If

                    ' Address parts are joined only when present. Example: "Rua A", "10", "Centro"
                    ' with no complement gives "Rua A, 10 - Centro".
                    byEndereco = rsEntrega.Fields("Endereco")
                    If rsEntrega.Fields("NumeroEndereco") <> "" Then
                        byEndereco = byEndereco & ", " & rsEntrega.Fields("NumeroEndereco")
                    End If
                    If rsEntrega.Fields("Bairro") <> "" Then
                        byEndereco = byEndereco & " - " & rsEntrega.Fields("Bairro")
                    End If
                    If rsEntrega.Fields("EnderecoComplemento") <> "" Then
                        byEndereco = byEndereco & " (" & rsEntrega.Fields("EnderecoComplemento") & ")"
                    End If
                    ' City and state are added only when the city code is positive and differs
                    ' from the company's own city in glTblEmpresa.
                    If rsEntrega.Fields("CodigoCidade") <> glTblEmpresa.Fields("CodigoCidade") And rsEntrega.Fields("CodigoCidade") > 0 Then
                        byEndereco = byEndereco & ", " & rsEntrega.Fields("Cidade") & " - " & rsEntrega.Fields("UF")
                    End If
                    byRetorno = byRetorno & Justifica(byEndereco, 48) & vbCrLf
                    ' If the address line left two trailing line breaks, one is dropped so no
                    ' blank line follows the address.
                    If Right(byRetorno, 4) = vbCrLf & vbCrLf Then
                        byRetorno = Left(byRetorno, Len(byRetorno) - 2)
                    End If
                    If byConferencia = True And glImprimirDocumentoClienteConferencia = True Then
                        If rsEntrega.Fields("Documento") <> "" Then
                            byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                            byRetorno = byRetorno & Justifica("DOCUMENTO: " & rsEntrega.Fields("Documento"), 48) & vbCrLf
                        End If
                    End If
                    byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                End If
            End If

            ' Without dotted separators, every item shares one quantity column: the widest
            ' quantity text plus 3. This needs a full pass over the rows before printing, hence
            ' the MoveFirst after it. Example: quantities "1" and "12.5" give a width of 7.
            If glImprimirPontilhadoEntreItens = False Then
                Do While Not rsComanda.EOF
                    If Len(rsComanda.Fields("Quantidade").ToString()) > LarguraColunaQuantidade Then
                        LarguraColunaQuantidade = Len(rsComanda.Fields("Quantidade").ToString())
                    End If
                    rsComanda.MoveNext()
                Loop
                LarguraColunaQuantidade = LarguraColunaQuantidade + 3
            End If

            rsComanda.MoveFirst()

            lgI = 1

            Do While Not rsComanda.EOF
                If glImprimirPontilhadoEntreItens = True Then
                    ' With dotted separators, each item sizes its own quantity column instead.
                    LarguraColunaQuantidade = Len(rsComanda.Fields("Quantidade").ToString()) + 3
                End If
                Dim strLetraItem As String = rsComanda.Fields("Unidade")

                ' The unit in brackets is shown only for items whose BalancaTipo is "P"
                ' (case-insensitive), and only on conference tickets. It uses the same height and
                ' width flags as the item text.
                If UCase(rsComanda.Fields("BalancaTipo")) <> "P" Then
                    strLetraItem = ""
                Else
                    If byConferencia = True Then
                        strLetraItem = MudaFonte_ESC_POS("(" & strLetraItem & ") ", True, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura)
                    Else
                        strLetraItem = ""
                    End If
                End If
                If byConferencia = True Then
                    ' Conference tickets pass the order number to the item builder. Other tickets
                    ' pass 0 and add each row's ValorUnitario into TotalGeral, which only the
                    ' totals section uses.
                    byRetorno = byRetorno & MontaAdicionaisObservacaoImpressaoTCPIP(rsComanda.Fields("Quantidade"), strLetraItem & rsComanda.Fields("Item"), LarguraColunaQuantidade, rsComanda.Fields("Adicionais"), rsComanda.Fields("Observacao"), rsComanda.RecordCount, 37, rsComanda.Fields("ValorUnitario"), byComandaTeleEntrega, rsComanda.Fields("SequencialDia"), "", True, rsComanda.Fields("ValorProduto"))
                Else
                    byRetorno = byRetorno & MontaAdicionaisObservacaoImpressaoTCPIP(rsComanda.Fields("Quantidade"), strLetraItem & rsComanda.Fields("Item"), LarguraColunaQuantidade, rsComanda.Fields("Adicionais"), rsComanda.Fields("Observacao"), rsComanda.RecordCount, 37, rsComanda.Fields("ValorUnitario"), 0, rsComanda.Fields("SequencialDia"), "", True, rsComanda.Fields("ValorProduto"))
                    TotalGeral = TotalGeral + rsComanda.Fields("ValorUnitario")
                End If

                ' Separators appear only when there are several rows. A dashed line goes between
                ' items when dotted mode is on; otherwise, and always after the last item, a bare
                ' line break is used. Example: with 3 items, a dash follows items 1 and 2, and a
                ' line break follows item 3.
                If rsComanda.RecordCount > 1 Then
                    If glImprimirPontilhadoEntreItens And lgI < rsComanda.RecordCount Then
                        byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                    Else
                        byRetorno = byRetorno & vbCrLf
                    End If
                End If
                lgI = lgI + 1
                rsComanda.MoveNext()
            Loop

            ' Back to the first row: the order's own fields below are read from it.
            rsComanda.MoveFirst()

            ' This removes the bare line break left after the last item, so the next section
            ' starts right below it.
            If rsComanda.RecordCount > 1 Then
                If Right(byRetorno, 2) = vbCrLf Then
                    byRetorno = Left(byRetorno, Len(byRetorno) - 2)
                End If
            End If

            ' Totals are printed only outside conference mode. The delivery fee is QtdeTeleEntrega
            ' times the option's Valor. Example: products 45.00 plus 2 × 5.00 gives TOTAL 55.00.
            ' Without a matching fee row, TOTAL equals the product sum.
            If glImprimirValoresETotais = True And byConferencia = False Then
                If glImprimirValorTeleEntregaSetor = True Then
                    rsEntrega = New Recordset

                    sqlStringTeleEntrega = "select ComandaTeleEntrega.QtdeTeleEntrega, TouchTeleEntregaOpcoes.Nome, TouchTeleEntregaOpcoes.Valor, "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "ComandaTeleEntrega.QtdeTeleEntrega * TouchTeleEntregaOpcoes.Valor as Total "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "From ComandaTeleEntrega "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "inner join TouchTeleEntregaOpcoes on TouchTeleEntregaOpcoes.Codigo = ComandaTeleEntrega.TeleEntrega "
                    sqlStringTeleEntrega = sqlStringTeleEntrega & "where ComandaTeleEntrega = " & byComandaTeleEntrega
                    rsEntrega.OpenService(sqlStringTeleEntrega, "ComandaTeleEntrega")
                    If rsEntrega.EOF = False Then

                        byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                        byRetorno = byRetorno & MudaFonte_ESC_POS(CentralizarTexto("TOTAL PRODUTOS: R$ " & Format(TotalGeral, "#,##0.00") & "", 48), True, True, False) & vbCrLf

                        byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                        byRetorno = byRetorno & MudaFonte_ESC_POS(CentralizarTexto("TELE ENTREGA: R$ " & Format(rsEntrega.Fields("Total"), "#,##0.00") & "", 48), True, True, False) & vbCrLf
                        TotalGeral = TotalGeral + rsEntrega.Fields("Total")
                    End If
                End If
                byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                byRetorno = byRetorno & MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(TotalGeral, "#,##0.00") & "", 48), True, True, False) & vbCrLf
            End If

            If byConferencia = True Then
                ' The conference notes block takes its payment, extras and observation values from
                ' the first row, where the cursor now rests.
                byRetorno = byRetorno + MontaObservacaoTeleEntrega(CStr(rsComanda.Fields("FormaPgtoTeleEntrega")), CStr(rsComanda.Fields("AdicionaisTeleEntrega")), CStr(rsComanda.Fields("ObservacaoTeleEntrega")), byComandaTeleEntrega, bySetor, rsComanda.Fields("TempoPedido"))
            End If

            If glImprimirOBSTeleEntregaNoSetor = True Then
                If Trim(rsComanda.Fields("ObservacaoTeleEntrega")) <> "" Then
                    byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                    byRetorno = byRetorno & MudaFonte_ESC_POS(Justifica("OBSERVAÇÃO: " & rsComanda.Fields("ObservacaoTeleEntrega"), 48) & vbCrLf, glImprimirObsNegrito, False)
                End If
                ' The preparation time is printed only when its value is greater than zero, with
                ' the minutes text in the alternate font.
                If Trim(rsComanda.Fields("TempoPedido")) > 0 Then
                    byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                    byRetorno = byRetorno & Justifica("TEMPO MÉDIO DE PREPARO: " & MudaFonte_ESC_POS(rsComanda.Fields("TempoPedido") & " minutos", True), 48) & vbCrLf
                End If
            End If

            If glImprimirDataHoraEntrega Then
                byRetorno = byRetorno & StrDup(48, "-") & vbCrLf
                Dim byDia As String
                Dim byHora As String
                Dim byDiaSemana As String = ""

                ' The main query already replaces a null date with 1900-01-01, so this branch only
                ' guards against a null that still gets through.
                If IsDBNull(rsComanda.Fields("DataEntregar")) Then
                    byDia = "01/01/1900"
                    byHora = "00:00"
                Else
                    byDia = Convert.ToDateTime(rsComanda.Fields("DataEntregar")).ToString("dd/MM/yyyy")
                    byHora = Convert.ToDateTime(rsComanda.Fields("DataEntregar")).ToString("HH:mm")
                    Dim ci = New System.Globalization.CultureInfo("pt-BR")
                    ' The pt-BR day name is uppercased, "Á" is replaced with "A", and anything
                    ' from a hyphen on is cut off. So "segunda-feira" prints as "(SEGUNDA) " and
                    ' "sábado" as "(SABADO) ".
                    byDiaSemana = ci.DateTimeFormat.GetDayName(Convert.ToDateTime(rsComanda.Fields("DataEntregar")).DayOfWeek).ToUpper.Replace("Á"c, "A"c)
                    If byDiaSemana.Contains("-") Then
                        byDiaSemana = "(" & Mid(byDiaSemana, 1, byDiaSemana.IndexOf("-")) & ") "
                    Else
                        byDiaSemana = "(" & byDiaSemana & ") "
                    End If
                End If
                ' Spaces push the date to the right edge of the 48 columns. Example: 20 label
                ' characters, plus a 10-character date, a space, "(SEGUNDA) " and "19:30", come to
                ' 46, so 2 spaces are inserted.
                byRetorno = byRetorno & "DATA/HORA ENTREGAR: " & StrDup(48 - Len("DATA/HORA ENTREGAR: " & byDia & " " & byDiaSemana & byHora), " ") & byDia & " " & byDiaSemana & byHora & vbCrLf
            End If

            byRetorno = byRetorno & StrDup(48, "-") & vbCrLf

            ' The footer gets the current time, the sector and the resolved terminal number.
            byRetorno = byRetorno & MontaRodapeImpressaoTCPIP(Now, bySetor, byTerminal)

        End If

        ' This final line break is added even when no rows matched, so an empty order still
        ' returns one line.
        byRetorno = byRetorno & vbCrLf

        MontaImpressao_ImpressoraTCPIP_TeleEntrega = byRetorno

    End Function

End Module
