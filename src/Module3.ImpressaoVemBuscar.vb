' Builds the text sent to a TCP/IP printer for a VemBuscar order, and works out order totals and
' whether delivery is free. MontaImpressao_ImpressoraTCPIP_VemBuscar runs one item query and then
' appends, in order, a header, a customer block, one block per item, totals, observations, the
' delivery date and a footer. It depends on many module-level gl* settings and on
' pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar, which it reads and then resets to 0. Totals
' from the database come from RetornaValorTotalComandaTeleEntrega, which sums pbSqlValorItem over
' item lines joined with pbSqlJoinAdicionais. RetornaValorTotalComanda applies that sum to
' pbComanda, and VerificaEntregaFreteGratis uses it for its minimum-value rule.
Imports CentralCompumate.Net
Imports System.Reflection
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MessagingToolkit.Barcode
Imports System.Globalization

Partial Module Module3

    ''' <summary>
    ''' The value of an item line of Comanda in SQL, as the tickets total it: the unpaid quantity
    ''' times the unit price plus the extras of one unit (joined by pbSqlJoinAdicionais).
    ''' </summary>
    Public Const pbSqlValorItem As String = "(Comanda.Quantidade - Comanda.QuantidadePaga) * (Comanda.ValorUnitario + ISNULL(ItemAdicionais.Valor, 0))"

    ''' <summary>The extras of one unit of each item line (ValorSomSub × Qtde), for pbSqlValorItem.</summary>
    Public Const pbSqlJoinAdicionais As String = "LEFT JOIN (SELECT ControleComanda, SUM(ValorSomSub * Qtde) AS Valor FROM ComandaItemObservacao GROUP BY ControleComanda) ItemAdicionais ON ItemAdicionais.ControleComanda = Comanda.Controle "

    ''' <summary>
    ''' byStatus is pasted unquoted inside IN (...), so it must be a ready comma list such as
    ''' "0,100". A nonzero bySetor2 swaps the Setor filter for a Setor2 filter and drops the status
    ''' filter. byTerminal 0 falls back to glTerminal. With no matching rows, the result is a single
    ''' line break.
    ''' </summary>
    Public Function MontaImpressao_ImpressoraTCPIP_VemBuscar(ByVal byComandaVemBuscar As Double, ByVal bySetor As Integer, ByVal byStatus As String, Optional ByVal byConferencia As Boolean = False, Optional ByVal bySetor2 As Integer = 0, Optional ByVal byTerminal As Double = 0) As String
        Dim rs As New Recordset
        Dim Texto As String = ""
        Dim ValorMaxQuantidadeColuna1 As Double = 0
        Dim TotalComandaVemBuscar As Double = 0
        Dim j As Integer
        Dim rs_Cliente As Recordset
        Dim lsSQLCliente As String = ""
        Dim lsEnderecoCliente As String = ""
        Dim lsTextoDadosCliente As String = ""
        Dim lsCodigoDocumentoCliente As String = ""
        Dim lsUnidade As String = ""

        If byTerminal = 0 Then byTerminal = glTerminal

        'Status: 0=Aguardando Impressão; 100=Impresso; 200=Entregue
        glSQL1 = "Select ISNull(ComandaVemBuscar.DataEntregar, '1900-01-01 00:00') as DataEntregar, ComandaVemBuscar.Nome as NomeCliente, ComandaVemBuscar.Observacao as ObservacaoVemBuscar, " & Mid(MontaRetornaSqlImprimirComanda(True, byTerminal), 8) & " Comanda.Comanda = " & byComandaVemBuscar
        If bySetor2 = 0 Then
            ' The status filter applies only to ordinary sector prints, never to the complementary
            ' sector (bySetor2 <> 0).
            glSQL1 = glSQL1 & " and Status IN (" & byStatus & ") "
        End If
        ' bySetor2 takes precedence: Setor is filtered only when bySetor is nonzero and bySetor2
        ' is 0. When both are 0, every sector is included.
        If bySetor <> 0 And bySetor2 = 0 Then
            glSQL1 = glSQL1 & "and Setor = " & bySetor & " "
        Else
            If bySetor2 <> 0 Then
                glSQL1 = glSQL1 & "and Setor2 = " & bySetor2 & " "
            End If
        End If
        ' Every non-aggregated column selected by the base query plus the three ComandaVemBuscar
        ' columns must be listed here. A column added to the select has to be added to this list
        ' as well, or the statement fails.
        glSQL1 = glSQL1 & "group by Comanda.Controle, Produto.Nome, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Encerrada, Comanda.Data, Comanda.Observacao, TouchSetorProduto.Setor, ComandaTeleEntrega.Observacao, ComandaTeleEntrega.Entrega, ComandaTeleEntrega.Adicionais, ComandaTeleEntrega.Cliente, ComandaTeleEntrega.FormaPgto, Comanda.SequencialDia, ComandaVemBuscar.DataEntregar, ComandaTeleEntrega.DataEntregar, ComandaVemBuscar.Nome, ComandaVemBuscar.Observacao, ComandaTeleEntrega.TempoPedido , Produto.Unidade, Produto.BalancaTipo "
        glSQL1 = glSQL1 & "Order By Comanda.Data, Comanda.Comanda, Comanda.Controle "
        ' The Replace runs over the whole statement, so every reference to
        ' ComandaTeleEntrega.Cliente, including the selected Cliente field used for the customer
        ' lookup below, reads ComandaVemBuscar.Cliente instead.
        glSQL1 = Replace(glSQL1, "ComandaTeleEntrega.Cliente", "ComandaVemBuscar.Cliente")

        rs.OpenService(glSQL1, "Comanda", "GERAL")

        '==================
        ' MONTANDO TITULO
        '==================
        If Not rs.EOF Then
            '11.08.2014 - Alterada trava do while para não apresentar erro
            For j = 1 To glAvancarCabecalhoLinhas
                ' Pads the top with glAvancarCabecalhoLinhas empty lines; a value of zero or less
                ' adds none.
                Texto = Texto & vbNewLine
            Next

            If bySetor2 <> 0 Then
                Texto = Texto & StrDup(48, "-") & vbNewLine
                Texto = Texto & MudaFonte_ESC_POS(CentralizarTexto("SETOR COMPLEMENTAR", 24, False), True, True, True) & vbNewLine
            End If

            ' The VemBuscar header is written only for a positive order number.
            If byComandaVemBuscar > 0 Then
                Texto = Texto & MontaCabecalhoVemBuscar(byConferencia)
            End If

            'Imprimir Título do Cabeçalho, caso esteja configurado em uma das opções de Setor de Impressão.
            If glImprimirTituloCabecalhoTCPIP = True Then
                Texto = Texto & MontaTituloCabecalhoImpressaoTCPIP(bySetor)
            End If

            ' Mesa and Comanda are taken from the first row, which is the earliest item by Data.
            Texto = Texto & MontaCabecalhoImpressaoTCPIP(rs.Fields("Mesa"), rs.Fields("Comanda"))

            '===================================================================================
            'Adicionado para imprimir Cliente e Telefone nos Pedidos a VemBuscar por Telefone ou CPF
            '===================================================================================

            If (glImprimirClienteTeleEntregaNoSetor And byConferencia = False) Or byConferencia = True Then

                ' The condition reduces to glImprimirClienteTeleEntregaNoSetor Or byConferencia,
                ' so a conference ticket always gets the customer block.
                rs_Cliente = New Recordset

                ' When no address code was set beforehand, this looks up the Endereco stored on
                ' the ComandaTeleEntrega row with the same number. If none exists, the code stays
                ' 0.
                If pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = 0 Then

                    Dim rs_Endereco As New Recordset
                    Dim sSQL As String = String.Format("SELECT Endereco FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = {0}", byComandaVemBuscar)

                    rs_Endereco.OpenService(sSQL, "ComandaTeleEntrega", "GERAL")

                    If Not rs_Endereco.EOF Then
                        pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = rs_Endereco.Fields("Endereco")
                    End If
                End If

                ' A non-empty ComandaVemBuscar.Nome wins over the registered Forcli name.
                lsSQLCliente = "Select Case When ComandaVemBuscar.Nome <> '' then ComandaVemBuscar.Nome Else Isnull(Forcli.Nome, '') EnD as NomeCliente, "
                ' A positive address code reads the chosen row of Endereco. Otherwise the address
                ' printed is the one on the Forcli record.
                If pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar > 0 Then
                    lsSQLCliente = lsSQLCliente & "Isnull(Endereco.Endereco, '') as Endereco, Isnull(Endereco.NumeroEndereco, '') as NumeroEndereco, Isnull(Endereco.Bairro, '') as Bairro, Isnull(Endereco.EnderecoComplemento, '') as EnderecoComplemento, Isnull(Endereco.Fone, '') as Fone, "
                    lsSQLCliente = lsSQLCliente & "Isnull(Endereco.CodigoCidade, 0) as CodigoCidade, Isnull(Endereco.Cidade, '') as Cidade, Isnull(Endereco.UF, '') as UF "
                Else
                    lsSQLCliente = lsSQLCliente & "Isnull(Forcli.Endereco, '') as Endereco, Isnull(Forcli.NumeroEndereco, '') as NumeroEndereco, Isnull(Forcli.Bairro, '') as Bairro, Isnull(Forcli.EnderecoComplemento, '') as EnderecoComplemento, Isnull(Forcli.Fone, '') as Fone, "
                    lsSQLCliente = lsSQLCliente & "Isnull(Forcli.CodigoCidade, 0) as CodigoCidade, Isnull(Forcli.Cidade, '') as Cidade, Isnull(Forcli.UF, '') as UF "
                End If
                ' Documento is selected only for conference tickets. It is also read only under
                ' byConferencia, so the field is never missing when used.
                If byConferencia Then lsSQLCliente = lsSQLCliente & ", ISNULL(Forcli.Documento, '') as Documento "
                lsSQLCliente = lsSQLCliente & "From ComandaVemBuscar "
                ' The customer filters sit in the ON clauses of left joins, so an order whose
                ' customer has no Forcli or Endereco row still returns one row, with the Isnull
                ' defaults: empty strings and city code 0.
                lsSQLCliente = lsSQLCliente & "Left Join Forcli on Forcli.Codigo = ComandaVemBuscar.Cliente and ComandaVemBuscar.Cliente = " & rs.Fields("Cliente") & " "
                lsSQLCliente = lsSQLCliente & "Left Join Endereco on Endereco.Forcli = ComandaVemBuscar.Cliente and Endereco.Forcli = " & rs.Fields("Cliente") & " and Endereco.Codigo = " & pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar & " "
                lsSQLCliente = lsSQLCliente & "where ComandaVemBuscar.ComandaVemBuscar = " & byComandaVemBuscar

                ' The address code is cleared as soon as it is in the SQL, so it serves one ticket
                ' only and a later ticket never reuses it.
                pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = 0

                rs_Cliente.OpenService(lsSQLCliente, "ComandaVemBuscar", "GERAL")

                If rs_Cliente.EOF = False Then

                    ' The phone is added only when present. Otherwise the line shows just
                    ' "CLIENTE: " and the name.
                    If rs_Cliente.Fields("Fone") <> "" Then
                        lsTextoDadosCliente = "CLIENTE/FONE: "
                        Texto = Texto & Justifica(lsTextoDadosCliente & rs_Cliente.Fields("NomeCliente") & " - " & rs_Cliente.Fields("Fone")) & vbNewLine
                    Else
                        lsTextoDadosCliente = "CLIENTE: "
                        Texto = Texto & Justifica(lsTextoDadosCliente & rs_Cliente.Fields("NomeCliente")) & vbNewLine
                    End If

                    ' Example: Endereco "Rua A", number "10", Bairro "Centro", complement "fundos"
                    ' gives "Rua A, 10 - Centro (fundos)". City and UF are added only when the
                    ' city code is positive and differs from the company's own glTblEmpresa city.
                    lsEnderecoCliente = rs_Cliente.Fields("Endereco")
                    If rs_Cliente.Fields("NumeroEndereco") <> "" Then
                        lsEnderecoCliente = lsEnderecoCliente & ", " & rs_Cliente.Fields("NumeroEndereco")
                    End If
                    If rs_Cliente.Fields("Bairro") <> "" Then
                        lsEnderecoCliente = lsEnderecoCliente & " - " & rs_Cliente.Fields("Bairro")
                    End If
                    If rs_Cliente.Fields("EnderecoComplemento") <> "" Then
                        lsEnderecoCliente = lsEnderecoCliente & " (" & rs_Cliente.Fields("EnderecoComplemento") & ")"
                    End If
                    If (rs_Cliente.Fields("CodigoCidade") <> glTblEmpresa.Fields("CodigoCidade")) And (rs_Cliente.Fields("CodigoCidade") > 0) Then
                        lsEnderecoCliente = lsEnderecoCliente & ", " & rs_Cliente.Fields("Cidade") & " - " & rs_Cliente.Fields("UF")
                    End If
                    Texto = Texto & Justifica(lsEnderecoCliente) & vbNewLine

                    ' An empty address leaves the text ending in two line breaks. Cutting the last
                    ' two characters removes that blank line.
                    If Right(Texto, 4) = vbNewLine & vbNewLine Then 'Retirar linha em branco
                        Texto = Left(Texto, Len(Texto) - 2)
                    End If

                    If byConferencia And glImprimirDocumentoClienteConferencia Then
                        If rs_Cliente.Fields("Documento") <> "" Then
                            Texto = Texto & StrDup(48, "-") & vbNewLine
                            lsCodigoDocumentoCliente = "DOCUMENTO: "
                            Texto = Texto & Justifica(lsCodigoDocumentoCliente & rs_Cliente.Fields("Documento")) & vbNewLine
                        End If
                    End If

                    Texto = Texto & StrDup(48, "-") & vbNewLine

                End If

            End If

            '===================================================================================

            If glImprimirPontilhadoEntreItens = False Then
                ' The first pass finds the longest quantity text so that every item lines up in
                ' one column, then adds 3. Example: quantities "1" and "12" give a width of 2 + 3
                ' = 5.
                Do While rs.EOF = False
                    If Len(rs.Fields("Quantidade").ToString) > ValorMaxQuantidadeColuna1 Then
                        ValorMaxQuantidadeColuna1 = Len(rs.Fields("Quantidade").ToString)
                    End If
                    rs.MoveNext()
                Loop
                ValorMaxQuantidadeColuna1 = ValorMaxQuantidadeColuna1 + 3
            End If

            ' The row position must return to the start after the width pass. The rows are then
            ' walked again for printing.
            rs.MoveFirst()
            j = 1
            Do While rs.EOF = False
                If glImprimirPontilhadoEntreItens = True Then
                    ' With dotted separators, each item uses its own quantity width instead of the
                    ' shared one.
                    ValorMaxQuantidadeColuna1 = Len(rs.Fields("Quantidade").ToString) + 3  'Através do sequencíal máximo funcionavam 3 dígitos, agora são atribuidos 4.
                End If
                lsUnidade = rs.Fields("Unidade")
                ' The unit prefix such as "(KG) " is printed only for BalancaTipo "P" (any case)
                ' on conference tickets. Every other case prints no unit.
                If UCase(rs.Fields("BalancaTipo")) <> "P" Then
                    lsUnidade = "" 'se não for produto de balança por KG não coloca KG antes do item
                ElseIf byConferencia Then
                    lsUnidade = MudaFonte_ESC_POS("(" & lsUnidade & ") ", True, glImprimirItensComDuplaAltura, glImprimirItensComDuplaLargura)
                Else
                    lsUnidade = ""
                End If
                ' A conference ticket passes the order number and leaves TotalComandaVemBuscar
                ' untouched, because its total is read from the database later. Other tickets pass
                ' 0 and add each row's ValorUnitario field to the running total printed below.
                If byConferencia Then
                    Texto = Texto & MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), lsUnidade & rs.Fields("Item"), ValorMaxQuantidadeColuna1, rs.Fields("Adicionais"), rs.Fields("Observacao"), rs.RecordCount, 37, rs.Fields("ValorUnitario"), byComandaVemBuscar, rs.Fields("SequencialDia"))
                Else
                    Texto = Texto & MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), lsUnidade & rs.Fields("Item"), ValorMaxQuantidadeColuna1, rs.Fields("Adicionais"), rs.Fields("Observacao"), rs.RecordCount, 37, rs.Fields("ValorUnitario"), 0, rs.Fields("SequencialDia"))
                    TotalComandaVemBuscar += rs.Fields("ValorUnitario")
                End If
                ' Separators appear only with two or more rows. With dotted lines, a dashed rule
                ' goes between items but not after the last one; otherwise a blank line follows
                ' each item.
                If rs.RecordCount > 1 Then
                    If (glImprimirPontilhadoEntreItens = True) And (j < rs.RecordCount) Then
                        Texto = Texto & StrDup(48, "-") & vbNewLine
                    Else
                        Texto = Texto & vbNewLine
                    End If
                End If
                j = j + 1
                rs.MoveNext()
            Loop
            ' Back to the first row: the order's own fields below are read from it.
            rs.MoveFirst()
            If rs.RecordCount > 1 Then
                ' With several items, a trailing line break left by the last item is removed
                ' before the next block.
                If Right(Texto, 2) = vbNewLine Then 'Retirar linha em branco
                    Texto = Left(Texto, Len(Texto) - 2)
                End If
            End If

            ' Totals are printed for conference tickets or when glImprimirValoresETotais is set,
            ' but never when glUF is "SC".
            If (glImprimirValoresETotais Or byConferencia) And (glUF <> "SC") Then
                Texto = Texto & StrDup(48, "-") & vbNewLine
                If byConferencia Then
                    ' The conference total comes from RetornaValorTotalComandaTeleEntrega: the
                    ' unpaid quantity times the unit price plus extras, restricted to bySetor when
                    ' it is nonzero.
                    Texto = Texto & MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(RetornaValorTotalComandaTeleEntrega(bySetor, byComandaVemBuscar), "#,##0.00") & "", , False), True, True, False) & vbNewLine
                Else
                    Texto = Texto & MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(TotalComandaVemBuscar, "#,##0.00") & "", , False), True, True, False) & vbNewLine
                End If

                ' The fixed observation is printed only inside the totals block, so it shares that
                ' block's conditions.
                If glObservacaoFixaConferencia <> "" Then
                    Texto = Texto & StrDup(48, "-") & vbNewLine
                    Texto = Texto & MudaFonte_ESC_POS(Justifica(glObservacaoFixaConferencia), True) & vbNewLine
                End If
            End If

            If glImprimirOBSTeleEntregaNoSetor Then

                ' ObservacaoVemBuscar is a grouped column, so it is the same on every row and the
                ' first row is enough.
                If Trim(rs.Fields("ObservacaoVemBuscar")) <> "" Then
                    Texto = Texto & StrDup(48, "-") & vbNewLine
                    Texto = Texto & MudaFonte_ESC_POS(Justifica("OBSERVAÇÃO: " & rs.Fields("ObservacaoVemBuscar")) & vbNewLine, glImprimirObsNegrito)
                End If

                ' A null TempoPedido skips the line. Only a value greater than 0 is printed.
                If IsDBNull(rs.Fields("TempoPedido")) Then
                    'Nao imprimir para entregas tipo Balcao
                Else
                    If Trim(rs.Fields("TempoPedido")) > 0 Then
                        Texto = Texto & StrDup(48, "-") & vbNewLine
                        Texto = Texto & Justifica("TEMPO MÉDIO DE PREPARO: " & MudaFonte_ESC_POS(rs.Fields("TempoPedido") & " minutos", True)) & vbNewLine
                    End If
                End If

            End If

            If glImprimirDataHoraEntrega = True Then
                Texto = Texto & StrDup(48, "-") & vbNewLine
                Dim dtStr As String
                Dim hrStr As String
                ' variável que será carregada com 
                ' o dia da semana.
                Dim DiaDaSemana As String = ""
                ' The query already turns a null date into 1900-01-01 00:00, so this branch mainly
                ' guards against DBNull. In that case no weekday is printed.
                If IsDBNull(rs.Fields("DataEntregar")) Then
                    dtStr = "01/01/1900"
                    hrStr = "00:00"
                Else
                    dtStr = Convert.ToDateTime(rs.Fields("DataEntregar")).ToString("dd/MM/yyyy")
                    hrStr = Convert.ToDateTime(rs.Fields("DataEntregar")).ToString("HH:mm")
                    ' uma instância para a cultura na qual 
                    ' desejo mostrar as informações. No caso, 
                    ' português do Brasil.
                    Dim Cultura As New CultureInfo("pt-BR")
                    ' obtém o dia da semana na cultura especificada 
                    ' e transforma a string obtida para maiúsculas.
                    DiaDaSemana = Cultura.DateTimeFormat.GetDayName(Convert.ToDateTime(rs.Fields("DataEntregar")).DayOfWeek).ToUpper.Replace("Á"c, "A"c)
                    ' pt-BR day names are upper-cased and trimmed at the hyphen, so
                    ' "segunda-feira" becomes "(SEGUNDA) ". "sábado" becomes "(SABADO) " through
                    ' the Á replacement, and "domingo" has no hyphen and stays whole.
                    If (DiaDaSemana.Contains("-")) Then
                        DiaDaSemana = String.Format("({0}) ", Mid(DiaDaSemana, 1, DiaDaSemana.IndexOf("-")))
                    Else
                        DiaDaSemana = String.Format("({0}) ", DiaDaSemana)
                    End If
                End If
                ' Right-aligns the date within 48 columns. Example: the 20-character label, a
                ' 10-character date, a space, "(SEGUNDA) " (10 characters) and "18:30" (5
                ' characters) total 46, so 2 spaces are inserted.
                Texto = Texto & "DATA/HORA ENTREGAR: " & StrDup(48 - Len("DATA/HORA ENTREGAR: " & dtStr & " " & DiaDaSemana & hrStr), " ") & dtStr & " " & DiaDaSemana & hrStr & vbNewLine
            End If


            Texto = Texto & StrDup(48, "-") & vbNewLine

            '30.10.2014 - Correção de capturar Transferência do mesmo setor indepontende do local do qual saiu
            Texto = Texto & MontaRodapeImpressaoTCPIP(Now, bySetor, byTerminal)
        End If

        ' The trailing line break is added even when no rows were found.
        Return Texto & vbNewLine

    End Function

    ''' <summary>
    ''' Two rules, checked in order. The first returns True when the order contains a combo product
    ''' linked to any ComandaCombo row with FreteGratis &gt; 0. The second compares the order total
    ''' against the DeliveryValorMinimoFreteGratis setting. The second rule totals pbComanda through
    ''' RetornaValorTotalComanda, not the byComandaTeleEntrega argument.
    ''' </summary>
    Public Function VerificaEntregaFreteGratis(ByVal byComandaTeleEntrega As Double) As Boolean

        Dim lsSQL As String
        Dim rs As New Recordset
        Dim rs_Combo As New Recordset

        VerificaEntregaFreteGratis = False

        Dim ProdutosVinculadosFreteGratis As String = ""

        ' The ProdutoVinculado values are joined unquoted into a comma list for the IN clause
        ' below.
        lsSQL = "select distinct ProdutoVinculado from ComandaCombo where FreteGratis > 0"
        rs.OpenService(lsSQL, "ComandaCombo", "GERAL")

        Do While rs.EOF = False
            If ProdutosVinculadosFreteGratis = "" Then
                ProdutosVinculadosFreteGratis = rs.Fields("ProdutoVinculado")
            Else
                ProdutosVinculadosFreteGratis = ProdutosVinculadosFreteGratis & "," & rs.Fields("ProdutoVinculado")
            End If
            rs.MoveNext()
        Loop

        ' An empty list skips the product rule, because an empty IN () would not be valid SQL.
        If ProdutosVinculadosFreteGratis <> "" Then
            lsSQL = "select Distinct ProdutoCombo from Comanda where Comanda = " & byComandaTeleEntrega & " and ProdutoCombo in (" & ProdutosVinculadosFreteGratis & ")"
            rs.OpenService(lsSQL, "Comanda", "GERAL")
            If rs.EOF = False Then
                VerificaEntregaFreteGratis = True
                Exit Function
            End If
        End If


        'Se chegou até aqui, verifica agora a configuração de Frete Grátis que desconsidera produto

        Dim ValorTotalComandaTeleEntrega As Decimal
        Dim DeliveryValorMinimoFreteGratis As Decimal = 0

        ' The Dado text is converted to decimal(18,2), and a null Dado counts as 0.00.
        lsSQL = "SELECT Convert(decimal(18,2), Isnull(Dado, '0.00')) AS DeliveryValorMinimoFreteGratis FROM DeliveryConfig WHERE Chave = 'DeliveryValorMinimoFreteGratis'"
        rs.OpenService(lsSQL, "DeliveryConfig", "GERAL")

        If rs.EOF = False Then
            DeliveryValorMinimoFreteGratis = rs.Fields("DeliveryValorMinimoFreteGratis")
        End If

        ' A minimum of 0 turns the value rule off. Example: with a minimum of 50.00, a total of
        ' 49.99 gives False and 50.00 gives True.
        If DeliveryValorMinimoFreteGratis <> 0 Then

            ValorTotalComandaTeleEntrega = RetornaValorTotalComanda()

            If (ValorTotalComandaTeleEntrega >= DeliveryValorMinimoFreteGratis) Then
                VerificaEntregaFreteGratis = True
            End If

        End If

    End Function

    ''' <summary>
    ''' What the items of byComanda are worth, each line as pbSqlValorItem values it; bySetor other
    ''' than 0 counts only the products of that sector on this terminal.
    ''' </summary>
    Public Function RetornaValorTotalComandaTeleEntrega(ByVal bySetor As Integer, ByVal byComanda As Double) As Double
        Dim rs As New Recordset
        Dim lsSQL As String

        ' The left join counts lines without extras as 0 extras. Example: quantity 3, paid 1, unit
        ' price 10, and one extra with ValorSomSub 1 × Qtde 2 gives (3 - 1) × (10 + 2) = 24.
        lsSQL = "SELECT SUM(" & pbSqlValorItem & ") AS Total FROM Comanda " & pbSqlJoinAdicionais
        lsSQL &= "WHERE Comanda.Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico)
        If bySetor <> 0 Then
            ' The sector's product list is looked up for glTerminal, not for a terminal passed by
            ' the caller.
            lsSQL &= " AND Comanda.Produto IN (SELECT Produto FROM TouchSetorProduto WHERE Terminal = " & ValorSQL(glTerminal, Recordset.TP.Numerico) & " AND Setor = " & ValorSQL(bySetor, Recordset.TP.Numerico) & ")"
        End If
        rs.OpenService(lsSQL, "Comanda")
        If rs.EOF Then Return 0

        ' SUM over no matching lines returns a null Total rather than no row, so it goes through
        ' glCommander.ValNull.
        Return glCommander.ValNull(rs.Fields("Total"), "**")
    End Function

    ''' <summary>What the items of the comanda on screen (pbComanda) are worth.</summary>
    Public Function RetornaValorTotalComanda() As Double
        ' Sector 0 means no sector filter: every item line of pbComanda is counted.
        Return RetornaValorTotalComandaTeleEntrega(0, pbComanda)
    End Function

End Module
