' Builds ESC/POS print text and sends it over TCP/IP to printers registered in TouchSetorProducao.
' The ticket printers look up the printer row, build the text with the MontaImpressao_* helpers
' and pass it to Imprimir_TCPIP, showing any message it returns together with the printer's
' address, brand/model and sector. The management reports each run a query and stop with a message
' when it returns no rows. Otherwise they build a title, lines and a total with the shared
' Monta*RelatorioGerencial helpers, add a footer and hand the text to ImprimirImpressoraGeral,
' which prints on sector glImpressoraGeral. Layout is laid out on 48 columns throughout.
Imports CentralCompumate.Net

Partial Module Module3

#Region "Metodo de impressão quando é via TCPIP e impresso onde se encontra o software"


    ''' <summary>
    ''' Prints the conference of a delivery order, or of a pickup order when byComandaTeleEntrega is
    ''' 0, on the general printer. When both numbers are nonzero, only the delivery order is
    ''' printed.
    ''' </summary>
    Public Sub Imprimir_Conferencia_Comanda_TeleEntrega_VemBuscar(ByVal byComandaTeleEntrega As Double, ByVal byComandaVemBuscar As Double, Optional ByVal byUmaVia As Boolean = False, Optional ByVal byTerminal As Double = 0)
        '###################################################################################################
        ' Esta função serve para acessar o servidor e montar a string da comanda a ser impresso basta não solicitar via como parametro a sua impressão
        '###################################################################################################       

        Dim rst As New Recordset
        Dim NomeImpressora As String
        Dim Protocolo As String
        Dim ViaImpressao, Cont As Integer
        Dim HoraFechamento As String
        Dim comandaBloqueada As Boolean
        Dim Setor As String

        ' A terminal of 0 stands for the current one, glTerminal.
        If byTerminal = 0 Then
            byTerminal = glTerminal
        End If

        glSQL1 = "" &
           "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, Codigo as Setor "

        glSQL1 &= "" &
            "from TouchSetorProducao "

        glSQL1 &= "" &
                "where Codigo = " & glImpressoraGeral

        ' The isnull wrappers turn a missing IP into "", so the check below skips printing both
        ' when no row is found and when the sector has no address.
        rst.OpenService(glSQL1, "TouchSetorProducao", "GERAL", False, True, 0)

        If Not rst.EOF Then

            If rst.Fields("IP") <> "" Then

                Dim MsgImpressao As String
                Dim StrImpressao As String
                Dim numseq As Integer
                Dim nSetorEtiqueta As Integer

                If byComandaTeleEntrega <> 0 Then
                    ' The text is built once, outside the copy loop, so every copy sends exactly
                    ' the same string.
                    StrImpressao = MontaImpressao_ImpressoraTCPIP_TeleEntrega(byComandaTeleEntrega, Nothing, "0,10,20,21,30,40", True, 0, 0)
                Else
                    StrImpressao = MontaImpressao_ImpressoraTCPIP_VemBuscar(byComandaVemBuscar, Nothing, "0,10,20,21,30,40", True, 0, 0)
                End If

                If glImprimirQRCodeNaConferencia Or glImprimirBarcodeNaConferencia Then
                    StrImpressao = AcrescentarFechamentoComando(StrImpressao)
                    ' The barcode or QR code is put in front of the check after the closing
                    ' command has been added to the body, and it is built from the number of the
                    ' order printed: the delivery number, or the pickup number when that is 0.
                    StrImpressao = Print_BARCODE_1D_2D(If(byComandaTeleEntrega <> 0, byComandaTeleEntrega, byComandaVemBuscar), glImprimirBarcodeNaConferencia, glImprimirQRCodeNaConferencia, rst.Fields("MarcaModelo")) & StrImpressao
                    'Uso esta linha pois qdo coexistir a impressão de um qrcode junto à uma linha pontilhada, haverá desalinhamento
                    StrImpressao = CorrigePrimeiraLinhaPontilhadoElginBematech(StrImpressao)

                End If

                ' The number of copies: with glViasConferenciaTeleEntregaVemBuscar = 2 the loop
                ' runs twice, or once when byUmaVia is True; a value of 0 with byUmaVia False
                ' prints nothing.
                Dim byNumeroVias As Integer = glViasConferenciaTeleEntregaVemBuscar

                If byUmaVia Then
                    byNumeroVias = 1
                End If

                For ViaImpressao = 1 To byNumeroVias

                    ' This flag is tested inside the loop, so when it is off the loop still runs
                    ' its copies but sends nothing.
                    If glImprimirComandaTCPIP Then
                        MsgImpressao = Imprimir_TCPIP(rst.Fields("MarcaModelo"), rst.Fields("IP"), rst.Fields("Porta"), StrImpressao)

                        ' A non-empty return from Imprimir_TCPIP is shown as the failure text,
                        ' once per failing copy, so two failed copies raise two dialogs.
                        If MsgImpressao <> "" Then
                            ExibeMensagem(MsgImpressao & vbCrLf & "IP: " & rst.Fields("IP") & ":" & rst.Fields("Porta") & vbCrLf _
                                          & "Marca/Modelo: " & rst.Fields("MarcaModelo") & vbCrLf _
                                          & "Setor: " & rst.Fields("Setor"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                        End If
                    End If

                Next

            End If

        End If


    End Sub

    ''' <summary>
    ''' Prints the ticket of a single item, found by Comanda.Controle, on the production sector that
    ''' its product is bound to for glTerminal in TouchSetorProduto.
    ''' </summary>
    Public Sub Imprimir_Item_Comanda(ByVal byComandaControle As Double)
        '###################################################################################################
        ' Esta função serve para montar o cupom 
        '###################################################################################################       

        Dim rst As New Recordset
        Dim MsgImpressao As String
        Dim StrImpressao As String
        Dim numseq As Integer
        Dim nSetorEtiqueta As Integer

        glSQL1 = "" &
           "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, TouchSetorProduto.Setor "

        glSQL1 &= "" &
            "from Comanda "

        ' The join includes the terminal, so the sector chosen for a product depends on glTerminal
        ' as well as on the product.
        glSQL1 &= "" &
            "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & glTerminal

        ' Both joins are left joins, so an item whose product has no sector still returns a row,
        ' with IP "" from isnull, and is then not printed.
        glSQL1 &= "" &
            "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "

        glSQL1 &= "" &
            "where  Comanda.Controle = " & byComandaControle

        rst.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        If Not rst.EOF Then

            If rst.Fields("IP") <> "" Then

                If glImprimirComandaTCPIP Then

                    ' The sector found for the item is passed to the text builder along with the
                    ' item's control number.
                    StrImpressao = MontaImpressao_Item_Comanda(byComandaControle, rst.Fields("Setor"))

                    MsgImpressao = Imprimir_TCPIP(rst.Fields("MarcaModelo"), rst.Fields("IP"), rst.Fields("Porta"), StrImpressao)

                    If MsgImpressao <> "" Then
                        ExibeMensagem(MsgImpressao & vbCrLf & "IP: " & rst.Fields("IP") & ":" & rst.Fields("Porta") & vbCrLf _
                                      & "Marca/Modelo: " & rst.Fields("MarcaModelo") & vbCrLf _
                                      & "Setor: " & rst.Fields("Setor"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                    End If

                End If

            End If

        End If

    End Sub

#End Region

#Region "Relatórios gerenciais na impressora geral"

    ''' <summary>
    ''' Prints the open tables, each with its number of comandas and what they are worth, and the
    ''' total, on the general printer.
    ''' </summary>
    Public Sub Imprimir_Relatorio_Gerencial_Mesas_Abertas(ByVal byTerminal As Double)
        Dim rs As New Recordset
        Dim lsImpressao As String = ""
        Dim lnTotal As Double = 0

        ' Returns one row per table with Mesa > 0. Comandas counts distinct comanda numbers and
        ' Total sums pbSqlValorItem over the rows produced by pbSqlJoinAdicionais.
        rs.OpenService("SELECT Comanda.Mesa, COUNT(DISTINCT Comanda.Comanda) AS Comandas, SUM(" & pbSqlValorItem & ") AS Total " &
                       "FROM Comanda " & pbSqlJoinAdicionais &
                       "WHERE Comanda.Mesa > 0 GROUP BY Comanda.Mesa ORDER BY Comanda.Mesa", "Comanda")
        If rs.EOF Then
            ExibeMensagem("Nenhuma mesa aberta!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If

        lsImpressao &= MontaTituloRelatorioGerencial("MESAS ABERTAS")
        ' The grand total is summed here from the per-table totals; for example, tables 3 at 45.00
        ' and 7 at 30.50 give TOTAL 75.50.
        Do While Not rs.EOF
            lsImpressao &= MontaLinhaValorRelatorioGerencial("MESA: " & rs.Fields("Mesa") & " - " & rs.Fields("Comandas") & " COMANDA(S)", rs.Fields("Total"))
            lnTotal += rs.Fields("Total")
            rs.MoveNext()
        Loop
        lsImpressao &= MontaTotalRelatorioGerencial(lnTotal)
        lsImpressao &= MontaRodapeImpressaoTCPIP(Now, 0, byTerminal)

        ImprimirImpressoraGeral(lsImpressao)
    End Sub

    ''' <summary>
    ''' Prints the items of table byMesa, comanda by comanda (only comanda byComanda when it is not 0),
    ''' with their extras and values and the total, on the general printer, for checking.
    ''' </summary>
    Public Sub Imprimir_Gerencial_Conferencia_Comanda_Mesa(ByVal byTerminal As Double, ByVal byMesa As Integer, ByVal byComanda As Double)
        Dim rs As New Recordset
        Dim rsAdicionais As New Recordset
        Dim lsFiltro As String
        Dim lsImpressao As String = ""
        Dim lsAdicionais As String
        ' Starts at -1 so that the first row, with any other comanda number, opens a header.
        Dim lnComanda As Double = -1
        Dim lnTotal As Double = 0

        ' The same filter feeds both queries, so extras are loaded only for the items being
        ' printed.
        lsFiltro = "WHERE Comanda.Mesa = " & ValorSQL(byMesa, Recordset.TP.Numerico) & " "
        If byComanda <> 0 Then lsFiltro &= "AND Comanda.Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico) & " "

        ' Quantidade is the unpaid part (Quantidade - QuantidadePaga). Ordering by comanda and
        ' then Controle keeps each comanda's items together, which the header check in the loop
        ' relies on.
        rs.OpenService("SELECT Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Produto.Nome AS Item, Comanda.Quantidade - Comanda.QuantidadePaga AS Quantidade, " &
                       "Comanda.ValorUnitario, " & pbSqlValorItem & " AS Valor, Comanda.Observacao " &
                       "FROM Comanda INNER JOIN Produto ON Produto.Codigo = Comanda.Produto " & pbSqlJoinAdicionais &
                       lsFiltro & "ORDER BY Comanda.Comanda, Comanda.Controle", "Comanda")
        If rs.EOF Then
            ExibeMensagem("Mesa " & byMesa & " sem comandas abertas!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If

        ' The extras of the items, written as the tickets write them: "2 x Nome" for flavours and
        ' counted extras (Tipo 1 and 2), the name alone for the others.
        rsAdicionais.OpenService("SELECT ComandaItemObservacao.ControleComanda, TouchObservacao.Nome, ComandaItemObservacao.Tipo, ComandaItemObservacao.Qtde " &
                                 "FROM ComandaItemObservacao " &
                                 "INNER JOIN TouchObservacao ON TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo " &
                                 "INNER JOIN Comanda ON Comanda.Controle = ComandaItemObservacao.ControleComanda " &
                                 lsFiltro & "ORDER BY ComandaItemObservacao.Controle", "ComandaItemObservacao")

        lsImpressao &= MontaTituloRelatorioGerencial("CONFERENCIA DE MESA")
        Do While Not rs.EOF
            ' A header is written only when the comanda number changes between consecutive rows.
            If rs.Fields("Comanda") <> lnComanda Then
                lnComanda = rs.Fields("Comanda")
                lsImpressao &= MontaCabecalhoImpressaoTCPIP(rs.Fields("Mesa"), lnComanda)
            End If

            lsAdicionais = ""
            ' Extras are matched in memory per item through DataTable.Select on its Controle. For
            ' example, extras Tipo 1 Qtde 2 "Calabresa" and Tipo 3 "Sem cebola" give "2 x
            ' Calabresa, Sem cebola".
            For Each lAdicional As DataRow In rsAdicionais.DataTable.Select("ControleComanda = " & rs.Fields("Controle"))
                If lsAdicionais <> "" Then lsAdicionais &= ", "
                If lAdicional("Tipo") = 1 Or lAdicional("Tipo") = 2 Then lsAdicionais &= CInt(lAdicional("Qtde")) & " x "
                lsAdicionais &= lAdicional("Nome")
            Next

            ' Passing the comanda as byComandaTeleEntrega prints the values, as on the conference
            ' of a delivery.
            lsImpressao &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), Len(rs.Fields("Quantidade").ToString) + 3, lsAdicionais, glCommander.ValNull(rs.Fields("Observacao"), ""), rs.RecordCount, 37, rs.Fields("Valor"), lnComanda, 0, "", True, rs.Fields("ValorUnitario"))
            ' The total adds the Valor of every printed row, whether or not a comanda filter was
            ' given.
            lnTotal += rs.Fields("Valor")
            rs.MoveNext()
        Loop
        lsImpressao &= MontaTotalRelatorioGerencial(lnTotal)
        lsImpressao &= MontaRodapeImpressaoTCPIP(Now, 0, byTerminal)

        ImprimirImpressoraGeral(lsImpressao)
    End Sub

    ''' <summary>
    ''' Prints the items transferred between tables (ComandaTransferencia): for each table and
    ''' comanda they came from and went to, the items, on the general printer.
    ''' </summary>
    Public Sub Imprimir_Gerencial_Transferencias(ByVal byTerminal As Double)
        Dim rs As New Recordset
        Dim lsImpressao As String = ""
        Dim lsTransferencia As String
        Dim lsTransferenciaAnterior As String = ""

        ' Ordering by origin and then destination puts rows with the same heading next to each
        ' other, so each transfer pair is printed under a single heading.
        rs.OpenService("SELECT ComandaTransferencia.MesaOrigem, ComandaTransferencia.ComandaOrigem, Comanda.Mesa, Comanda.Comanda, " &
                       "Produto.Nome AS Item, Comanda.Quantidade - Comanda.QuantidadePaga AS Quantidade " &
                       "FROM ComandaTransferencia " &
                       "INNER JOIN Comanda ON Comanda.Controle = ComandaTransferencia.ControleComanda " &
                       "INNER JOIN Produto ON Produto.Codigo = Comanda.Produto " &
                       "ORDER BY ComandaTransferencia.MesaOrigem, ComandaTransferencia.ComandaOrigem, Comanda.Mesa, Comanda.Comanda, Comanda.Controle", "ComandaTransferencia")
        If rs.EOF Then
            ExibeMensagem("Nenhuma transferência entre mesas!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If

        lsImpressao &= MontaTituloRelatorioGerencial("TRANSFERENCIAS")
        Do While Not rs.EOF
            ' The heading doubles as the grouping key, e.g. "MESA 4 COMANDA 12 >> MESA 9 COMANDA
            ' 30". A new one is written only when this text changes.
            lsTransferencia = "MESA " & rs.Fields("MesaOrigem") & " COMANDA " & rs.Fields("ComandaOrigem") & " >> MESA " & rs.Fields("Mesa") & " COMANDA " & rs.Fields("Comanda")
            If lsTransferencia <> lsTransferenciaAnterior Then
                ' lsTransferenciaAnterior starts as "", so the separator goes between groups but
                ' not before the first one.
                If lsTransferenciaAnterior <> "" Then lsImpressao &= StrDup(48, "-") & vbCrLf
                lsImpressao &= MudaFonte_ESC_POS(Justifica(lsTransferencia), True) & vbCrLf
                lsTransferenciaAnterior = lsTransferencia
            End If
            lsImpressao &= Justifica(rs.Fields("Quantidade") & " x " & rs.Fields("Item")) & vbCrLf
            rs.MoveNext()
        Loop
        ' Closes the last group, which the loop never separates.
        lsImpressao &= StrDup(48, "-") & vbCrLf
        lsImpressao &= MontaRodapeImpressaoTCPIP(Now, 0, byTerminal)

        ImprimirImpressoraGeral(lsImpressao)
    End Sub

    ''' <summary>The header of a management print-out: the lines to advance and the title, large.</summary>
    Private Function MontaTituloRelatorioGerencial(ByVal byTitulo As String) As String
        ' The print-out starts with glAvancarCabecalhoLinhas line breaks; the title between the
        ' dashed lines is centred in 24 columns, half of the 48 used by plain lines.
        Dim STR As String = CrLf(glAvancarCabecalhoLinhas)

        STR &= StrDup(48, "-") & vbCrLf
        STR &= MudaFonte_ESC_POS(CentralizarTexto(byTitulo, 24), True, True, True) & vbCrLf
        STR &= StrDup(48, "-") & vbCrLf

        Return STR
    End Function

    ''' <summary>A line of a management print-out with its value at the end of the 48 columns; no value for glUF "SC".</summary>
    Private Function MontaLinhaValorRelatorioGerencial(ByVal byTexto As String, ByVal byValor As Double) As String
        If glUF = "SC" Then Return Justifica(byTexto) & vbCrLf

        ' The value is aligned at the end of the line. Format "#,##0.00" gives two decimals and
        ' group separators from the current culture, so 1234.5 prints as the culture writes
        ' 1,234.50.
        Return Justifica(byTexto, 37, 0, 0, 0, "R$ " & Format(byValor, "#,##0.00")) & vbCrLf
    End Function

    ''' <summary>The total of a management print-out, large; none for glUF "SC".</summary>
    Private Function MontaTotalRelatorioGerencial(ByVal byTotal As Double) As String
        ' The leading dashed line is always written, so when glUF is "SC" the total section is
        ' just this line.
        Dim STR As String = StrDup(48, "-") & vbCrLf

        If glUF <> "SC" Then
            STR &= MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(byTotal, "#,##0.00"), 48), True, True) & vbCrLf
            STR &= StrDup(48, "-") & vbCrLf
        End If

        Return STR
    End Function

    ''' <summary>
    ''' Sends a print-out to the general printer (the TouchSetorProducao sector glImpressoraGeral), as
    ''' the conference tickets go; a failure is shown with the printer's address.
    ''' </summary>
    Private Sub ImprimirImpressoraGeral(ByVal byImpressao As String)
        Dim rst As New Recordset

        rst.OpenService("SELECT ISNULL(IP, '') AS IP, ISNULL(Porta, 0) AS Porta, ISNULL(MarcaModelo, '') AS MarcaModelo, Codigo AS Setor FROM TouchSetorProducao WHERE Codigo = " & ValorSQL(glImpressoraGeral, Recordset.TP.Numerico), "TouchSetorProducao")
        ' Exits without a message when the sector has no row or no IP, or when
        ' glImprimirComandaTCPIP is off; only a failed send is reported.
        If rst.EOF OrElse rst.Fields("IP") = "" OrElse Not glImprimirComandaTCPIP Then Exit Sub

        Dim MsgImpressao As String = Imprimir_TCPIP(rst.Fields("MarcaModelo"), rst.Fields("IP"), rst.Fields("Porta"), byImpressao)
        If MsgImpressao <> "" Then
            ExibeMensagem(MsgImpressao & vbCrLf & "IP: " & rst.Fields("IP") & ":" & rst.Fields("Porta") & vbCrLf &
                          "Marca/Modelo: " & rst.Fields("MarcaModelo") & vbCrLf & "Setor: " & rst.Fields("Setor"), TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If
    End Sub

#End Region

#Region "Impressao TCPIP itens de comanda ESC_POS"
    ''' <summary>
    ''' Wraps a ready item layout into a ticket. It adds the advance lines, a logo marker when
    ''' glCaminhoLogo is set, and a header numbered by RetornaProximaComanda. After the layout come
    ''' a dashed line, the footer and two blank lines.
    ''' </summary>
    Public Function MontaImpressao_ImpressoraTCPIP_TICKET(ByVal byMarcaModelo As String, ByVal byLayout As String) As String
        'byLayout = Itens de comanda sem montar o logotipo do estabelecimento
        Dim StrImpressao As String
        Dim nLinha As Integer

        StrImpressao = ""

        If StrImpressao <> "" Then

            StrImpressao &= CortaPapel(byMarcaModelo)

        End If

        'utilizado para avançar a mandar para o avançar o papel para começar a imprimir
        For nLinha = 1 To glAvancarCabecalhoLinhas
            ' One line break per glAvancarCabecalhoLinhas feeds paper before the content begins.
            StrImpressao &= vbCrLf
        Next

        'Imprime Logotipo 
        If glCaminhoLogo <> "" Then

            ' A marker token is written into the text in place of any image data.
            StrImpressao &= "{([LOGOTIPO])}" & vbCrLf

        End If


        'Montagem do cabecalho
        StrImpressao &= MontaCabecalhoImpressaoTCPIP_TICKET(RetornaProximaComanda)
        StrImpressao &= byLayout

        'Montagem do rodape

        StrImpressao &= StrDup(48, "-") & vbCrLf

        ' The footer gets the current time and Nothing for the other two arguments.
        StrImpressao &= MontaRodapeImpressaoTCPIP(Now, Nothing, Nothing)

        StrImpressao &= vbCrLf & vbCrLf

        Return StrImpressao

    End Function
    ''' <summary>
    ''' Produces "COMANDA: n" in the changed font, centred in 24 columns, followed by a 48-column
    ''' dashed line.
    ''' </summary>
    Public Function MontaCabecalhoImpressaoTCPIP_TICKET(ByVal byComanda As Double) As String
        Dim StrImpressao As String

        StrImpressao = ""
        StrImpressao &= MudaFonte_ESC_POS(CentralizarTexto("COMANDA: " & byComanda, 24, False), True, True, True, False) & vbCrLf

        StrImpressao &= StrDup(48, "-") & vbCrLf

        Return StrImpressao
    End Function


#End Region

    ''' <summary>
    ''' Holds a dot image as a BitArray with its size. Height and Width are Short, so each is
    ''' limited to 32767.
    ''' </summary>
    Private Class BitMapData
        Public Dots As BitArray
        Public Height As Short
        Public Width As Short
    End Class

    ''' <summary>
    ''' Positions of the text printed with a barcode. Both = 3 equals AbovBarcode (1) plus
    ''' BelowBarcode (2) numerically.
    ''' </summary>
    Public Enum Barcode_Code_Position As Integer
        NotPrint = 0
        AbovBarcode = 1
        BelowBarcode = 2
        Both = 3
    End Enum

End Module
