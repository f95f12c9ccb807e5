' Prints order tickets ("comandas") and supports the touch terminal around that printing. Local
' printers are fed by a PrintPage handler that draws from module-level pbPrint* values in
' 25-character rows. Network printers get a text string whose item rows come from the query built
' by MontaRetornaSqlImprimirComanda. The caller appends the filter and GROUP BY to that query, and
' the rows are then formatted by the TCPIP header, item and footer helpers. Several functions
' overwrite the shared glSQL1/glSQL2 buffers, and CarregaImpressoraLocal sets glPrinter. The
' module also allocates pay-and-take ticket numbers, checks delivery and pickup records, and plays
' a notification sound.
Imports System.Drawing
Imports System.Drawing.Printing
Imports CentralCompumate.Net
Partial Module Module3

    ''' <summary>
    ''' Always plays the embedded toque resource in the requested mode. With the default Background
    ''' mode the call returns while the sound keeps playing, so StopBackGroundSoundFile can cut it
    ''' short.
    ''' </summary>
    Public Sub PlayBackgroundSoundFile(Optional byArquivoWav As String = "", Optional byAudioPlayMode As AudioPlayMode = AudioPlayMode.Background, Optional byTempoSegundosReproduzindo As Integer = 3)
        My.Computer.Audio.Play(My.Resources.toque, byAudioPlayMode)
    End Sub

    Public Sub StopBackGroundSoundFile()

        ' Stops whatever My.Computer.Audio is playing, including a sound started in BackgroundLoop
        ' mode, which would otherwise repeat.
        My.Computer.Audio.Stop()

    End Sub

    ''' <summary>
    ''' Sets glPrinter only when the chosen name is found among the installed printers. When nothing
    ''' matches, glPrinter keeps its previous value.
    ''' </summary>
    Public Sub CarregaImpressoraLocal()
        Dim PrinterPadrao = New PrinterSettings, byPrinterConfig As String

        ' Reads the registry setting stored under this process's name, so renaming the executable
        ' makes the saved printer choice unreachable.
        byPrinterConfig = glCommander.ValNull(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "TouchTerminalDefaultPrinter", ""), "")

        For v = 0 To PrinterSettings.InstalledPrinters.Count - 1
            ' A saved printer name takes priority. The system default printer is used only when no
            ' name was saved.
            If byPrinterConfig <> "" Then
                If byPrinterConfig = PrinterSettings.InstalledPrinters(v) Then
                    glPrinter = byPrinterConfig
                End If
            Else
                If PrinterPadrao.PrinterName = PrinterSettings.InstalledPrinters(v) Then
                    glPrinter = PrinterPadrao.PrinterName
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a plain-text ticket for one item on a 48-column layout. It uses the same helpers as
    ''' the network path, but with no values (0) and a footer stamped with the current time.
    ''' </summary>
    Public Function MontaImpressao_ImpressoraLocal2(byComanda As Double, byMesa As Integer, byQtde As Double, byItem As String, byAdicionais As String, byObservacao As String, bySetor As Integer, bySequencialDia As Integer) As String
        Dim byStrPrint As String = ""

        If glImprimirTituloCabecalhoTCPIP Then byStrPrint &= MontaTituloCabecalhoImpressaoTCPIP(bySetor)
        byStrPrint &= MontaCabecalhoImpressaoTCPIP(byMesa, byComanda)
        byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(byQtde, byItem, 0, byAdicionais, byObservacao, 1, 48, 0, 0, bySequencialDia, "", False, 0)

        byStrPrint &= StrDup(48, "-") & vbNewLine
        byStrPrint &= MontaRodapeImpressaoTCPIP(Date.Now, bySetor, 0)
        byStrPrint &= vbNewLine

        Return byStrPrint

    End Function

    ''' <summary>
    ''' PrintPage handler that draws one ticket from the pbPrint* module values, which must be set
    ''' before printing starts. Each row's y position is linha times the font height. Text rows are
    ''' kept to 25 characters, and the dashed rules are 27.
    ''' </summary>
    Public Sub MontaImpressao_ImpressoraLocal(ByVal sender As Object, ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim linha As Integer = 0

        'Montando string de impressão comanda padrão para impressoras locais
        Dim alinhamento As New StringFormat With {.Alignment = StringAlignment.Near}
        ' Row 0. Its y is a literal 0 because linha is still 0.
        ev.Graphics.DrawString("---------------------------", pbPrintFont, Brushes.Black, 0, linha, alinhamento)
        linha += 1
        ' Both header forms end at column 25. Comanda "123" alone gives 13 spaces + "COMANDA:
        ' 123". Mesa "5" with comanda "123" gives "MESA: 5" + 6 spaces + "COMANDA: 123". Mesa and
        ' comanda text longer than 10 characters combined gives StrDup a negative count, which
        ' raises an ArgumentException.
        If pbPrintMesa = 0 Then
            ev.Graphics.DrawString(StrDup(16 - pbPrintComanda.Length, " ") & "COMANDA: " & pbPrintComanda, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), New StringFormat)
        Else
            ev.Graphics.DrawString("MESA: " & pbPrintMesa & StrDup(10 - (pbPrintMesa.Length + pbPrintComanda.Length), " ") & "COMANDA: " & pbPrintComanda, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), New StringFormat)
        End If
        linha += 1
        ev.Graphics.DrawString("---------------------------", pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
        Dim clPrint As String = pbPrintItem
        ' The quantity prefix is the quantity text plus " x ", so q+3 characters. The loop runs
        ' while anything follows that prefix, so an empty item name draws no item row at all.
        Dim lenLinha As Integer = clPrint.Length + Len(pbPrintQtdeItens.ToString) + 3
        Dim First As Boolean = True
        Dim strLine As String
        Do While lenLinha > Len(pbPrintQtdeItens.ToString) + 3
            If First Then
                ' The first row fits 22-q characters of the name after the prefix. With quantity
                ' "2" (q=1) that is "2 x " plus 21 characters, 25 in total.
                strLine = pbPrintQtdeItens & " x " & Left(pbPrintItem, 22 - Len(pbPrintQtdeItens.ToString))
                linha += 1
                ev.Graphics.DrawString(strLine, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                ' Each remaining row is indented by q+3 spaces. With a 30-character name, the 9
                ' leftover characters print on a second row. After that only the 4-space indent is
                ' left, so the loop stops.
                clPrint = StrDup(Len(pbPrintQtdeItens.ToString) + 3, " ") & Mid(clPrint, 23 - Len(pbPrintQtdeItens.ToString))
                lenLinha = clPrint.Length
                First = False
            Else
                strLine = Left(clPrint, 25)
                linha += 1
                ev.Graphics.DrawString(strLine, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                clPrint = StrDup(Len(pbPrintQtdeItens.ToString) + 3, " ") & Mid(clPrint, 26)
                lenLinha = clPrint.Length
            End If
        Loop

        If pbPrintAdicionais <> "" Then
            Dim lenAdicionais As Integer = pbPrintAdicionais.Length
            Dim First1 As Boolean = True
            ' This overwrites the module value with its indented, parenthesised form. The value
            ' that goes in is therefore not the value that comes out.
            pbPrintAdicionais = StrDup(Len(pbPrintQtdeItens.ToString) + 3, " ") & "(" & pbPrintAdicionais & ")"
            Dim strLine1, clMontaL As String
            clMontaL = pbPrintAdicionais

            Do While lenAdicionais > 0
                If First1 Then
                    strLine1 = Left(clMontaL, 25)
                    First1 = False
                    ' The rest starts at character 26 of the decorated text. The loop ends when
                    ' nothing is left after a 25-character cut.
                    clMontaL = Mid(pbPrintAdicionais, 26)
                    linha += 1
                    ev.Graphics.DrawString(strLine1, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                    lenAdicionais = clMontaL.Length
                Else
                    ' Continuation rows drop leading spaces from the remainder and add the same
                    ' indent as the item rows.
                    clMontaL = StrDup(Len(pbPrintQtdeItens.ToString) + 3, " ") & LTrim(clMontaL)
                    strLine1 = Left(clMontaL, 25)
                    linha += 1
                    ev.Graphics.DrawString(strLine1, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                    clMontaL = Mid(clMontaL, 26)
                    lenAdicionais = clMontaL.Length
                End If
            Loop
        End If

        If pbPrintObs <> "" Then
            Dim lenObs As Integer = pbPrintObs.Length
            Dim strOut, strLine2 As String
            Dim firstOBS As Boolean = True
            ' This consumes pbPrintObs as it prints. A 50-character note prints as 19 characters
            ' after "OBS.: ", then 25, then 6, and the field ends empty.
            Do While lenObs > 0
                strOut = pbPrintObs
                If firstOBS Then
                    linha += 1
                    ' Draws an empty string only to leave one blank row before the note.
                    ev.Graphics.DrawString("", pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                    strLine2 = Mid(strOut, 1, 19)
                    strLine2 = "OBS.: " & strLine2
                Else
                    strLine2 = Mid(strOut, 1, 25)
                End If
                linha += 1
                ev.Graphics.DrawString(strLine2, pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
                If firstOBS Then
                    pbPrintObs = Mid(pbPrintObs, 20)
                    firstOBS = False
                Else
                    pbPrintObs = Mid(pbPrintObs, 26)
                End If
                lenObs = pbPrintObs.Length
            Loop
        End If

        linha += 1
        ev.Graphics.DrawString("---------------------------", pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
        linha += 1
        ' The footer rows also come to 25 characters: 10+7+8 and 7+8+10. They take the last 8 and
        ' the first 10 characters of pbPrintDataHora. A terminal longer than 7 characters or a
        ' sector longer than 8 makes the StrDup count negative.
        ev.Graphics.DrawString("Terminal: " & glTerminal & StrDup(7 - Len(glTerminal.ToString), " ") & Right(pbPrintDataHora, 8), pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
        linha += 1
        ev.Graphics.DrawString("Setor: " & pbPrintSetor & StrDup(8 - Len(pbPrintSetor.ToString), " ") & Left(pbPrintDataHora, 10), pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
        linha += 1
        ev.Graphics.DrawString("---------------------------", pbPrintFont, Brushes.Black, 0, linha * pbPrintFont.GetHeight(ev.Graphics), alinhamento)
        'fim da montagem do string de impressão
    End Sub

    Public Function RetornaProximaComanda() As Double
        ' The configured lower bound is only a minimum. BuscaProximaComandaPaguePegue still moves
        ' past numbers that are taken.
        Dim InicialComanda As Double = glCommander.ValNull(glTouchTerminalLimiteInferiorComandaInicial, "**")

        RetornaProximaComanda = BuscaProximaComandaPaguePegue(InicialComanda)

    End Function

    ''' <summary>
    ''' The next pay-and-take comanda number, byInicial at least: the one after the last number
    ''' handed out (kept in EntradaPadrao), passing numbers that still have items in Comanda. The
    ''' number returned is kept as the last one, so each ticket of a sequence gets its own.
    ''' </summary>
    Public Function BuscaProximaComandaPaguePegue(byInicial As Double) As Double
        Dim rs As New Recordset
        Dim lComanda As Double = glCommander.ValNull(PegaEntradaPadraoService("ComandaPROXIMACOMANDAPAGUEPEGUE"), "**") + 1

        ' If the last stored number is 41 and byInicial is 100, the search starts at 100. When the
        ' stored value and byInicial are both missing or zero, it starts at 1.
        If lComanda < byInicial Then lComanda = byInicial
        If lComanda < 1 Then lComanda = 1

        ' One query per candidate. If 100 and 101 already have Comanda rows, the loop stops at
        ' 102.
        Do
            rs.OpenService("SELECT Comanda FROM Comanda WHERE Comanda = " & ValorSQL(lComanda, Recordset.TP.Numerico), "Comanda")
            If rs.EOF Then Exit Do
            lComanda += 1
        Loop

        ' The chosen number is stored as the new last number. The next call therefore starts one
        ' above it, even if this ticket is never used.
        GravaEntradaPadraoService("ComandaPROXIMACOMANDAPAGUEPEGUE", lComanda)

        Return lComanda
    End Function

    Public Function VerificaTeleEntrega(byComanda As Double) As Boolean
        Dim rsTele As New Recordset

        VerificaTeleEntrega = False
        glSQL1 = "Select Comanda From Comanda "
        glSQL1 &= "Left Join ComandaTeleEntrega on ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda "
        ' The WHERE filters on the joined delivery key, so rows without a matching
        ' ComandaTeleEntrega record drop out. The result is True only when the comanda has rows
        ' and a delivery record.
        glSQL1 &= "Where ComandaTeleEntrega = " & byComanda
        rsTele.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        If rsTele.EOF = False Then VerificaTeleEntrega = True

    End Function

    Public Function VerificaVemBuscar(byComanda As Double) As Boolean
        Dim rsVemBuscar As New Recordset

        VerificaVemBuscar = False
        glSQL1 = "Select Comanda From Comanda "
        glSQL1 &= "Left Join ComandaVemBuscar on ComandaVemBuscar.ComandaVemBuscar = Comanda.Comanda "
        ' Same test as VerificaTeleEntrega, against the pickup table ComandaVemBuscar.
        glSQL1 &= "Where ComandaVemBuscar = " & byComanda
        rsVemBuscar.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        If rsVemBuscar.EOF = False Then VerificaVemBuscar = True

    End Function

    Public Function RetornaQtdeAdicionaisExtras(byComandaTeleEntrega As Double, byPos As Integer) As Integer
        Dim byStr As String = ""
        Dim rs As New Recordset

        RetornaQtdeAdicionaisExtras = 0
        byStr = "select QtdeAdicionais from ComandaTeleEntrega where ComandaTeleEntrega = " & byComandaTeleEntrega
        rs.OpenService(byStr, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If rs.EOF = False Then
            ' QtdeAdicionais is a comma list indexed from zero by byPos. For "2,0,1" with byPos 2
            ' the result is 1. A byPos past the end throws. The function returns 0 when no
            ' delivery row exists.
            Dim add() = Split(rs.Fields("QtdeAdicionais"), ",")
            RetornaQtdeAdicionaisExtras = add(byPos)
        End If

    End Function

    ''' <summary>
    ''' Returns a SELECT that ends in "where ". The caller must append the condition and a GROUP BY
    ''' listing every non-aggregated column, as MontaImpressao_ImpressoraTCPIP does. The text is
    ''' also left in glSQL1 and the add-ons subquery in glSQL2.
    ''' </summary>
    Public Function MontaRetornaSqlImprimirComanda(Optional byComandaVemBuscar As Boolean = False, Optional byTerminal As Double = 0) As String
        Dim exibirValores As String = " touchObservacao.Nome "

        ' Terminal 0 means the current terminal. This value picks which TouchSetorProduto row
        ' supplies each product's Setor.
        If byTerminal = 0 Then byTerminal = glTerminal

        If glImprimirValoresETotais Then
            ' With values enabled, an observation that carries a price prints as its name followed
            ' by the price in brackets, in pt-br currency format. A zero price prints the bare
            ' name.
            exibirValores = " CASE WHEN TouchObservacao.Valor <> 0 THEN touchObservacao.Nome + ' (' + FORMAT(TouchObservacao.Valor, 'C', 'pt-br') + ')' ELSE touchObservacao.Nome END "
        End If
        If glUtilizarProdutoComAreas Then
            ' Correlated subquery that concatenates one text per observation of the outer Comanda
            ' row through FOR XML PATH(''). Each entry starts with the literal four characters
            ' \n\n, optionally followed by "Area[x] ". Types 1 and 2 add "qty x " before the name.
            ' STUFF(...,1,4,'') then removes the leading \n\n.
            glSQL2 = String.Format("isnull((select stuff(( select Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then '\n\n' + (case when isnull(CAIO.Area, '') = '' then '' else 'Area[' + Convert(varchar(20), CAIO.Area) + '] ' end) + Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + {0} When ISnull(ComandaItemObservacao.Tipo, 0) = 2 then '\n\n' + (case when isnull(CAIO.Area, '') = '' then '' else 'Area[' + Convert(varchar(20), CAIO.Area) + '] ' end) + Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + {1}  else '\n\n' + (case when isnull(CAIO.Area, '') = '' then '' else 'Area[' + Convert(varchar(20), CAIO.Area) + '] ' end) + {2} end ", exibirValores, exibirValores, exibirValores)

            glSQL2 &= "from Comanda C "
            glSQL2 &= "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
            glSQL2 &= "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
            glSQL2 &= "Left Join ComandaAreaItemObservacao CAIO on CAIO.ControleItemObservacao = ComandaItemObservacao.Controle "
            glSQL2 &= "where C.Controle = Comanda.Controle "
            glSQL2 &= "for xml path ('') ), 1, 4, '')), '') "
        Else
            Dim exibirQuebraLinha As String = ""
            Dim exibirSeparador As String = ", "
            ' STUFF must remove exactly the prefix of the first entry. That prefix is ", " (2
            ' characters), or " " plus the literal \n\n (1+4=5) when add-ons go on new lines.
            Dim charRemover As Integer = 2

            If glImprimirAdicionaisNovaLinha Then
                exibirSeparador = " "
                exibirQuebraLinha = "'\n\n' +"
                charRemover += 3
            End If

            glSQL2 = "isnull((select stuff(( select '" + exibirSeparador + "' + Case When ISnull(ComandaItemObservacao.Tipo, 0) = 1 then " & exibirQuebraLinha & " Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + " & exibirValores & " WHEN ISNULL(ComandaItemObservacao.Tipo, 0) = 2 then " & exibirQuebraLinha & " Convert(nvarchar(20), Convert(int, ISnull(ComandaItemObservacao.Qtde, 0))) + ' x ' + " & exibirValores & " else " & exibirQuebraLinha & " " & exibirValores & " end "

            glSQL2 &= "from Comanda C "
            glSQL2 &= "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
            glSQL2 &= "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
            glSQL2 &= "where C.Controle = Comanda.Controle "
            glSQL2 &= "for xml path ('') ), 1, " & charRemover & ", '')), '') "

        End If
        ' Quantidade is the unpaid quantity. The column named ValorUnitario is the line total for
        ' that quantity, surcharges included. With unit price 10, quantity 3 with 1 paid, and one
        ' add-on of ValorSomSub 1.5 with Qtde 2, the total is 3×2 + 2×10 = 26.
        glSQL1 = "select ISNull(ComandaTeleEntrega.FormaPgto, '') as FormaPgtoTeleEntrega, Isnull(ComandaTeleEntrega.Cliente, 0) as Cliente, Isnull(ComandaTeleEntrega.Observacao, '') as ObservacaoTeleEntrega, Isnull(ComandaTeleEntrega.Entrega, '') as Entrega, Isnull(ComandaTeleEntrega.Adicionais, '') as AdicionaisTeleEntrega, Produto.Nome as Item, Comanda.Controle, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Convert(float,Comanda.Quantidade) - Convert(float,Comanda.QuantidadePaga) as Quantidade, "
        ' The SUM over the joined ComandaItemObservacao rows is why callers must GROUP BY. The
        ' join repeats each Comanda row once per observation.
        glSQL1 &= "((ISNULL(SUM(Isnull(ComandaItemObservacao.ValorSomSub, 0) * Isnull(ComandaItemObservacao.Qtde, 0)),0) * (Quantidade - QuantidadePaga)) + ((quantidade - QuantidadePaga) * valorunitario)) as ValorUnitario , "
        glSQL1 &= "Comanda.ValorUnitario AS ValorProduto, "
        ' Non-empty notes and add-on lists get a leading CRLF, and empty ones stay ''. The
        ' subquery text appears twice in the CASE because it is pasted in, not aliased.
        glSQL1 &= "Comanda.Encerrada, Comanda.Data, case isnull(Comanda.Observacao,'') when '' then '' else CHAR(13)+CHAR(10) + Comanda.Observacao end as Observacao, "
        glSQL1 &= "case " & glSQL2 & " when '' then '' else CHAR(13)+CHAR(10) + " & glSQL2 & " end as Adicionais "
        glSQL1 &= ",TouchSetorProduto.Setor, Comanda.SequencialDia, Isnull(ComandaTeleEntrega.TempoPedido, 0) as TempoPedido, Produto.Unidade, Produto.BalancaTipo "
        glSQL1 &= "from Comanda "
        glSQL1 &= "inner Join Produto on Produto.Codigo = Comanda.Produto "
        glSQL1 &= "left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & byTerminal & " "
        glSQL1 &= "left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = Comanda.Controle "
        glSQL1 &= "left join ComandaTeleEntrega on ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda "
        ' The pickup table is only joined, and none of its columns are selected. It is there for
        ' conditions the caller appends.
        If byComandaVemBuscar Then glSQL1 &= "left join ComandaVemBuscar on ComandaVemBuscar.ComandaVemBuscar = Comanda.Comanda "
        glSQL1 &= "where "

        Return glSQL1

    End Function

    Public Function MontaImpressao_ImpressoraTCPIP(byMarcaModelo As String, byComanda As Double, bySetor As Integer, byStatus As String, bySetor2 As Integer, Optional ByVal byCancelamento As Boolean = False, Optional byTerminal As Double = 0) As String
        Dim rs As New Recordset, byStrPrint As String = "", byValorMax As Double = 0, byValorTotal As Double = 0, byConta As Integer

        If byTerminal = 0 Then
            byTerminal = glTerminal
        End If
        ' byStatus is pasted in as raw SQL, for example "1,2". When bySetor2 is set, the status
        ' filter is skipped and the filter is on Setor2 instead of Setor. When both sectors are 0,
        ' every sector is included.
        glSQL1 = MontaRetornaSqlImprimirComanda(False, byTerminal) & " Comanda.Comanda = " & byComanda
        If bySetor2 = 0 Then
            glSQL1 &= " and Status IN (" & byStatus & ") "
        End If
        If bySetor <> 0 And bySetor2 = 0 Then
            glSQL1 &= "and Setor = " & bySetor & " "
        ElseIf bySetor2 <> 0 Then
            glSQL1 &= "and Setor2 = " & bySetor2 & " "
        End If
        ' This list has to match every non-aggregated column in MontaRetornaSqlImprimirComanda. A
        ' column added to that SELECT must also be added here.
        glSQL1 &= "group by Comanda.Controle, Produto.Nome, Comanda.Comanda, Comanda.Mesa, Comanda.Produto, Comanda.Quantidade, Comanda.QuantidadePaga, Comanda.ValorUnitario, Comanda.Encerrada, Comanda.Data, Comanda.Observacao, TouchSetorProduto.Setor, ComandaTeleEntrega.Observacao, ComandaTeleEntrega.Entrega, ComandaTeleEntrega.Adicionais, ComandaTeleEntrega.Cliente, ComandaTeleEntrega.FormaPgto, Comanda.SequencialDia, ComandaTeleEntrega.TempoPedido, Produto.Unidade, Produto.BalancaTipo "
        glSQL1 &= "Order By Comanda.Data, Comanda.Comanda, Comanda.Controle "
        rs.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        If rs.EOF = False Then
            ' Item-by-item mode prints one full ticket per row, with CortaPapel between tickets
            ' but not before the first.
            If glImprimirComandaTCPIPItemAItem Then
                Do While rs.EOF = False
                    If byStrPrint <> "" Then byStrPrint &= CortaPapel(byMarcaModelo)
                    For i = 1 To glAvancarCabecalhoLinhas
                        byStrPrint &= vbNewLine
                    Next
                    If bySetor2 <> 0 Then
                        byStrPrint &= StrDup(48, "-") & vbNewLine
                        byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("SETOR COMPLEMENTAR", 24, False), True, True, True, False) & vbNewLine
                    End If
                    If byCancelamento Then
                        ' The cancel banner depends on the row count of the whole result, not of
                        ' this ticket. Every ticket of a multi-row cancel says "CANCELAMENTO
                        ' COMANDA".
                        If rs.RecordCount > 1 Then
                            byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("CANCELAMENTO COMANDA", 24, False), True, True, True, False) & vbNewLine
                        Else
                            byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("CANCELAMENTO ITEM", 24, False), True, True, True, False) & vbNewLine
                        End If
                    End If
                    If glImprimirTituloCabecalhoTCPIP Then byStrPrint &= MontaTituloCabecalhoImpressaoTCPIP(bySetor)

                    byStrPrint &= MontaCabecalhoImpressaoTCPIP(rs.Fields("Mesa"), rs.Fields("Comanda"))

                    byValorMax = Len(rs.Fields("Quantidade").ToString) + 3

                    If glImprimirValoresETotais Then
                        ' Each ticket's total is its own item's value. For UF "SC" the item value
                        ' is sent as 0 and the total stays 0. The grouped mode below has no such
                        ' exception.
                        If glUF <> "SC" Then
                            byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), byValorMax, rs.Fields("Adicionais"), rs.Fields("Observacao"), 1, 48, rs.Fields("ValorUnitario"), 0, rs.Fields("SequencialDia"), "", True, rs.Fields("ValorProduto"))
                            byValorTotal = rs.Fields("ValorUnitario")
                        Else
                            byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), byValorMax, rs.Fields("Adicionais"), rs.Fields("Observacao"), 1, 48, 0, 0, rs.Fields("SequencialDia"), "", True, rs.Fields("ValorProduto"))
                        End If
                    Else
                        byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), byValorMax, rs.Fields("Adicionais"), rs.Fields("Observacao"), 1, 48, 0, 0, rs.Fields("SequencialDia"), "", True, rs.Fields("ValorProduto"))
                    End If
                    byStrPrint &= StrDup(48, "-") & vbNewLine
                    If glImprimirValoresETotais Then
                        byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(byValorTotal, "#,##0.00") & "", 48, False), True, True, False, False) & vbNewLine
                        byStrPrint &= StrDup(48, "-") & vbNewLine
                    End If
                    ' Item tickets pass terminal 0 to the footer, while the grouped ticket passes
                    ' byTerminal.
                    byStrPrint &= MontaRodapeImpressaoTCPIP(Date.Now, bySetor, 0)
                    byStrPrint &= vbNewLine
                    rs.MoveNext()
                Loop
            Else
                For i = 1 To glAvancarCabecalhoLinhas
                    byStrPrint &= vbNewLine
                Next
                If bySetor2 <> 0 Then
                    byStrPrint &= StrDup(48, "-") & vbNewLine
                    byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("SETOR COMPLEMENTAR", 24, False), True, True, True, False) & vbNewLine
                End If
                If byCancelamento Then
                    If rs.RecordCount > 1 Then
                        byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("CANCELAMENTO COMANDA", 24, False), True, True, True, False) & vbNewLine
                    Else
                        byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("CANCELAMENTO ITEM", 24, False), True, True, True, False) & vbNewLine
                    End If
                End If

                If glImprimirTituloCabecalhoTCPIP Then byStrPrint &= MontaTituloCabecalhoImpressaoTCPIP(bySetor)

                ' The grouped ticket takes its header from the first row only.
                byStrPrint &= MontaCabecalhoImpressaoTCPIP(rs.Fields("Mesa"), rs.Fields("Comanda"))

                ' The first pass finds the widest quantity text across all rows, so every item
                ' lines up after the same indent. For quantities "2" and "0.5" the width is 3,
                ' plus 3 for " x ", giving 6.
                Do While rs.EOF = False
                    If Len(rs.Fields("Quantidade").ToString) > byValorMax Then byValorMax = Len(rs.Fields("Quantidade").ToString)

                    rs.MoveNext()
                Loop
                byValorMax += 3
                rs.MoveFirst()
                byConta = 1
                Do While rs.EOF = False
                    If glImprimirValoresETotais Then
                        byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), byValorMax, rs.Fields("Adicionais"), rs.Fields("Observacao"), rs.RecordCount, 48, rs.Fields("ValorUnitario"), 0, rs.Fields("SequencialDia"), "", True, rs.Fields("ValorProduto"))
                        byValorTotal += rs.Fields("ValorUnitario")
                    Else
                        byStrPrint &= MontaAdicionaisObservacaoImpressaoTCPIP(rs.Fields("Quantidade"), rs.Fields("Item"), byValorMax, rs.Fields("Adicionais"), rs.Fields("Observacao"), rs.RecordCount, 48, 0, 0, rs.Fields("SequencialDia"), "", True, rs.Fields("ValorProduto"))
                    End If
                    ' Between items comes a dashed rule when that option is on and the item is not
                    ' the last; otherwise a blank line, including after the last item. A
                    ' single-item ticket gets neither.
                    If rs.RecordCount > 1 Then
                        If glImprimirPontilhadoEntreItens And byConta < rs.RecordCount Then
                            byStrPrint &= StrDup(48, "-") & vbNewLine
                        Else
                            byStrPrint &= vbNewLine
                        End If
                    End If
                    byConta += 1
                    rs.MoveNext()
                Loop
                If rs.RecordCount > 1 Then
                    ' Removes one trailing CRLF (two characters), the separator left after the
                    ' last item.
                    If Right(byStrPrint, 2) = vbNewLine Then
                        byStrPrint = Left(byStrPrint, Len(byStrPrint) - 2)
                    End If
                End If
                If glImprimirUtensiliosJuntoItensSetor Then byStrPrint &= MontaImpressaoUtensiliosSTR(bySetor)

                byStrPrint &= StrDup(48, "-") & vbNewLine
                If glImprimirValoresETotais Then
                    byStrPrint &= MudaFonte_ESC_POS(CentralizarTexto("TOTAL: R$ " & Format(byValorTotal, "#,##0.00") & "", 48, False), True, True, False, False) & vbNewLine
                    byStrPrint &= StrDup(48, "-") & vbNewLine
                End If
                rs.MoveFirst()
                byStrPrint &= MontaRodapeImpressaoTCPIP(Date.Now, bySetor, byTerminal)
            End If
        End If
        ' Every result starts with a one-space line sent through MudaFonte_ESC_POS. An empty query
        ' result therefore still returns this prefix and a trailing newline, but no item lines.
        byStrPrint = MudaFonte_ESC_POS(" ", True, False, False, False) & vbNewLine & byStrPrint
        byStrPrint &= vbNewLine

        Return byStrPrint

    End Function

End Module
