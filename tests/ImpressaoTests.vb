Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' A TcpListener on 127.0.0.1 standing for an ESC/POS printer: it keeps the bytes of each
''' connection, one print-out each.
''' </summary>
Friend Class ImpressoraDeTeste
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system choose a free port, which Porta reads back for the printer rows.
    ''' </summary>
    Private ReadOnly fListener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Shared by the reading thread and the test thread; every access is under SyncLock on this
    ''' list.
    ''' </summary>
    Private ReadOnly fRecebidos As New List(Of Byte())

    Public Sub New()
        fListener.Start()
        ' A background thread, so a thread still blocked in AcceptTcpClient does not keep the test
        ' run alive.
        Dim lLeitura As New Thread(AddressOf Receber) With {.IsBackground = True}
        lLeitura.Start()
    End Sub

    Public ReadOnly Property Porta As Integer
        Get
            Return CType(fListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Clients are served one at a time. Each connection is read to its end, so each print-out is
    ''' one entry, in arrival order.
    ''' </summary>
    Private Sub Receber()
        Try
            Do
                Using lCliente As TcpClient = fListener.AcceptTcpClient(), lDados As New MemoryStream
                    ' CopyTo returns only when the sender closes its side; until then the next
                    ' connection waits to be accepted.
                    lCliente.GetStream().CopyTo(lDados)
                    SyncLock fRecebidos
                        fRecebidos.Add(lDados.ToArray())
                    End SyncLock
                End Using
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    ''' <summary>The print-outs received, as bytes, once byQtde have come (or after 5 s).</summary>
    Public Function Bytes(byQtde As Integer) As List(Of Byte())
        ' Polls every 20 ms and returns a copy, so later arrivals do not change the list a test
        ' reads. After 5 s it returns whatever has come, possibly fewer than byQtde, so a missing
        ' print-out fails an assert instead of hanging.
        Dim lLimite As Date = Now.AddSeconds(5)
        Do
            SyncLock fRecebidos
                If fRecebidos.Count >= byQtde OrElse Now > lLimite Then Return New List(Of Byte())(fRecebidos)
            End SyncLock
            Thread.Sleep(20)
        Loop
    End Function

    ''' <summary>The print-outs received, read back from IBM860, once byQtde have come.</summary>
    Public Function Textos(byQtde As Integer) As List(Of String)
        ' Each print-out is decoded with code page 860, the same code page the tickets are
        ' expected to be sent in.
        Return Bytes(byQtde).Select(Function(b) Encoding.GetEncoding(860).GetString(b)).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the listener, which ends Receber; a connection not yet accepted is not recorded.
        fListener.Stop()
    End Sub
End Class


''' <summary>
''' The printing module: tickets sent to a TcpListener on 127.0.0.1 standing for the ESC/POS printer
''' (its IP and port in the TouchSetorProducao row the test writes), the ticket builders on values,
''' the management print-outs and the website orders accepted and printed.
''' </summary>
<TestFixture>
Public Class ImpressaoTests
    ''' <summary>
    ''' ESC and GS start ESC/POS commands. CORTE is GS V 'B' 0, the feed-and-cut that every ticket
    ''' is expected to end with.
    ''' </summary>
    Private Shared ReadOnly ESC As String = Chr(27)
    Private Shared ReadOnly GS As String = Chr(29)
    Private Shared ReadOnly CORTE As String = GS & "VB" & Chr(0)

    <SetUp>
    Public Sub Preparar()
        ' Clears every table the printing functions read, and resets the shared print globals, so
        ' one test's rows and settings do not reach the next.
        ServicoLocal.Limpar("Comanda", "ComandaItemObservacao", "ComandaTeleEntrega", "ComandaTransferencia", "TouchSetorProducao",
                            "TouchSetorProduto", "Produto", "TouchObservacao", "EntradaPadrao")
        ImpressaoPadrao()
    End Sub

    <TearDown>
    Public Sub Encerrar()
        ImpressaoPadrao()
    End Sub

    Private Shared Sub GravaImpressora(bySetor As Integer, byNome As String, byPorta As Integer, Optional byTicket As Integer = 0)
        Grava("TouchSetorProducao", False, "Codigo", bySetor, "Nome", byNome, "IP", "127.0.0.1", "Porta", byPorta,
              "MarcaModelo", "EPSON", "ImpressoraTicket", byTicket, "TerminalTicket", If(byTicket <> 0, 1, 0))
    End Sub

    ''' <summary>The general printer (sector 9), where the management print-outs go.</summary>
    Private Shared Function ImpressoraGeral() As ImpressoraDeTeste
        Dim lImpressora As New ImpressoraDeTeste
        ' Sector 9 becomes the general printer. glImprimirComandaTCPIP makes the print-outs go
        ' over TCP to the test listener.
        GravaImpressora(9, "CAIXA", lImpressora.Porta)
        glImpressoraGeral = 9
        glImprimirComandaTCPIP = True
        Return lImpressora
    End Function

    Private Shared Sub GravaProdutos()
        Grava("Produto", False, "Codigo", 10, "Nome", "X-BURGUER")
        Grava("Produto", False, "Codigo", 11, "Nome", "REFRIGERANTE")
    End Sub

    Private Shared Function GravaItem(byComanda As Integer, byMesa As Integer, byProduto As Integer, byQtde As Double, byValor As Double, Optional byStatus As Integer = 0) As Long
        ' With True, Grava returns the new row's key, used as the item's Controle. Every item is
        ' written as already sent (Enviado 1).
        Return Grava("Comanda", True, "Comanda", byComanda, "Mesa", byMesa, "Produto", byProduto, "Quantidade", byQtde,
                     "ValorUnitario", byValor, "Status", byStatus, "Enviado", 1)
    End Function

    <Test>
    Public Sub ImprimirTCPIPEntregaEmIBM860ComCorteOuDevolveOErro()
        Using lImpressora As New ImpressoraDeTeste
            ' An empty string means the print-out went through.
            Assert.That(Imprimir_TCPIP("EPSON", "127.0.0.1", lImpressora.Porta, "Ação: pão e açúcar" & vbCrLf), [Is].EqualTo(""))
            ' The text encoded in IBM860, followed by the cut, is the whole of what the printer
            ' must receive.
            Dim lEsperado As Byte() = Encoding.GetEncoding("IBM860").GetBytes("Ação: pão e açúcar" & vbCrLf & CORTE)
            Assert.That(lImpressora.Bytes(1).Single(), [Is].EqualTo(lEsperado))
            ' IBM860, the Portuguese DOS code page: ç is 135 and ã 132.
            Assert.That(lEsperado(1), [Is].EqualTo(135))
            Assert.That(lEsperado(2), [Is].EqualTo(132))
        End Using

        ' A port is taken and released at once, so nothing listens on it. The connection is then
        ' refused, and Imprimir_TCPIP returns a non-empty error text instead of throwing.
        Dim lLivre As New TcpListener(IPAddress.Loopback, 0)
        lLivre.Start()
        Dim lPortaSemImpressora As Integer = CType(lLivre.LocalEndpoint, IPEndPoint).Port
        lLivre.Stop()
        Assert.That(Imprimir_TCPIP("EPSON", "127.0.0.1", lPortaSemImpressora, "TESTE"), [Is].Not.Empty)
    End Sub

    <Test>
    Public Sub FonteCentralizacaoEJustificacaoDasLinhas()
        ' Plain text comes back unchanged. Bold wraps it in ESC ! 8 and a reset to ESC ! 0.
        Assert.That(MudaFonte_ESC_POS("X"), [Is].EqualTo("X"))
        Assert.That(MudaFonte_ESC_POS("X", True), [Is].EqualTo(ESC & "!" & Chr(8) & "X" & ESC & "!" & Chr(0)))
        ' 56 = 8 + 16 + 32: with all three flags, the three ESC ! bits are set together.
        Assert.That(MudaFonte_ESC_POS("X", True, True, True), [Is].EqualTo(ESC & "!" & Chr(56) & "X" & ESC & "!" & Chr(0)))

        ' 10 − 3 = 7 spare columns: 3 go on the left and the odd one goes right, giving 4.
        Assert.That(CentralizarTexto("ABC", 10), [Is].EqualTo("   ABC    "))
        ' Called without the width, as the pickup ticket does: the 48 columns of the ticket.
        Assert.That(CentralizarTexto("TOTAL", , False), [Is].EqualTo(Space(21) & "TOTAL" & Space(22)))
        ' A blank text with the third argument True comes back as 10 spaces.
        Assert.That(CentralizarTexto("  ", 10, True), [Is].EqualTo(Space(10)))

        ' Called with the text alone, as the pickup ticket does: one line of 48 columns at most.
        Assert.That(Justifica("CLIENTE: ANA - 5199999999"), [Is].EqualTo("CLIENTE: ANA - 5199999999"))
        ' The value ends at column 48.
        Assert.That(Justifica("2 x COCA", 38, 0, 0, 0, "R$ 5,00"), [Is].EqualTo("2 x COCA" & Space(33) & "R$ 5,00"))

        Dim lTexto As String = "O RATO ROEU A ROUPA DO REI DE ROMA E A RAINHA FICOU COM RAIVA"
        ' Width 20: the lines are joined by vbCrLf and split back on it here.
        Dim lLinhas As String() = Split(Justifica(lTexto, 20), vbCrLf)
        Assert.That(lLinhas.Length, [Is].GreaterThan(2))
        For i As Integer = 0 To lLinhas.Length - 2
            ' Every line but the last is spread to the full width.
            Assert.That(lLinhas(i).Length, [Is].EqualTo(20), lLinhas(i))
        Next
        Assert.That(lLinhas.Last.Length, [Is].LessThanOrEqualTo(20))
        ' Splitting the lines back into words gives the original text, so no word is lost, cut or
        ' reordered.
        Assert.That(String.Join(" ", String.Join(" ", lLinhas).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)), [Is].EqualTo(lTexto))

        ' With a value, the first line carries it at column 48, and the other lines follow.
        lLinhas = Split(Justifica(lTexto, 20, 0, 0, 0, "R$ 1,00"), vbCrLf)
        ' The first line is 20 columns of text, 21 spaces and the 7-character value: 48.
        Assert.That(lLinhas(0).Length, [Is].EqualTo(48))
        Assert.That(lLinhas(0), [Does].EndWith(Space(21) & "R$ 1,00"))
        Assert.That(String.Join(" ", String.Join(" ", lLinhas).Replace("R$ 1,00", "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)), [Is].EqualTo(lTexto))
    End Sub

    <Test>
    Public Sub CabecalhoEItemDoTicket()
        ' Dashes 48 wide around "MESA: 5", 29 spaces and "COMANDA: 123" (7 + 29 + 12 = 48), in
        ' bold plus one more size flag.
        Assert.That(MontaCabecalhoImpressaoTCPIP(5, 123), [Is].EqualTo(
            StrDup(48, "-") & vbCrLf &
            MudaFonte_ESC_POS("MESA: 5" & Space(29) & "COMANDA: 123", True, True) & vbCrLf &
            StrDup(48, "-") & vbCrLf))
        ' Without a table the comanda ends at column 48.
        Assert.That(MontaCabecalhoImpressaoTCPIP(0, 123), [Does].Contain(Space(36) & "COMANDA: 123"))

        ' An item with its extras, notes and value, in bold.
        glImprimirValoresETotais = True
        glImprimirItensNegrito = True
        ' Quantity 2, total 25.5 and unit value 12.75. The 6 is the indent of the extras and notes
        ' lines, and the total line is 40 spaces plus 8 characters, 48 in all.
        Dim lItem As String = MontaAdicionaisObservacaoImpressaoTCPIP(2, "X-BURGUER", 6, vbCrLf & "BACON, OVO", vbCrLf & "SEM CEBOLA", 1, 48, 25.5, 0, 0, "", True, 12.75)
        Assert.That(lItem, [Is].EqualTo(
            MudaFonte_ESC_POS("2   x X-BURGUER (R$ 12,75)", True) & vbCrLf &
            Space(6) & "(BACON, OVO)" & vbCrLf &
            Space(6) & "OBS.: SEM CEBOLA" & vbCrLf &
            Space(40) & "R$ 25,50" & vbCrLf))

        ' In Santa Catarina no value is printed.
        glUF = "SC"
        ' With glUF "SC" both the unit value and the total line are left out, and the empty extras
        ' and notes add no lines.
        lItem = MontaAdicionaisObservacaoImpressaoTCPIP(2, "X-BURGUER", 6, "", "", 1, 48, 25.5, 0, 0, "", True, 12.75)
        Assert.That(lItem, [Is].EqualTo(MudaFonte_ESC_POS("2   x X-BURGUER", True) & vbCrLf))

        ' A long name is spread over the line and goes on in the next one, under the name.
        glUF = ""
        glImprimirValoresETotais = False
        glImprimirItensNegrito = False
        ' The 4 passed here indents the continuation line, as the 6 above indented the extras.
        lItem = MontaAdicionaisObservacaoImpressaoTCPIP(1, "PIZZA GRANDE DE CALABRESA COM CEBOLA E AZEITONAS PRETAS E BORDA RECHEADA", 4, "", "")
        Dim lLinhas As String() = Split(lItem.TrimEnd(vbCr, vbLf), vbCrLf)
        Assert.That(lLinhas.Length, [Is].EqualTo(2))
        Assert.That(lLinhas(0), [Does].StartWith("1 x PIZZA"))
        Assert.That(lLinhas(0).Length, [Is].EqualTo(48))
        Assert.That(lLinhas(1), [Does].StartWith(Space(4)).And.EndWith("BORDA RECHEADA"))
        Assert.That(lLinhas.All(Function(l) l.Length <= 48), [Is].True)
    End Sub

    <Test>
    Public Sub CodigosDeBarrasEUtensilios()
        ' The output opens with ESC @ and ESC a 1 to centre, and ends with ESC a 0 back to the
        ' left.
        Dim lCodigos As String = Print_BARCODE_1D_2D("1234", True, True, "EPSON TM-T20")
        Assert.That(lCodigos, [Does].StartWith(ESC & "@" & ESC & "a" & Chr(1)))
        ' QR code: the data with its length plus 3, then the print command.
        Assert.That(lCodigos, [Does].Contain(GS & "(k" & Chr(7) & Chr(0) & "1P0" & "1234" & GS & "(k" & Chr(3) & Chr(0) & "1Q0"))
        ' CODE128: the data with its length plus 2, width 2.
        Assert.That(lCodigos, [Does].Contain(GS & "w" & Chr(2)))
        ' The length byte is 6: "{A" plus the 4 digits.
        Assert.That(lCodigos, [Does].Contain(GS & "kI" & Chr(6) & "{A1234"))
        Assert.That(lCodigos, [Does].EndWith(ESC & "a" & Chr(0) & vbCrLf))

        ' Bematech keeps the width at 1; without the 2D flag there is no QR code.
        lCodigos = Print_BARCODE_1D_2D("1234", True, False, "BEMATECH MP-4200")
        Assert.That(lCodigos, [Does].Contain(GS & "w" & Chr(1)))
        Assert.That(lCodigos, [Does].Not.Contain(GS & "(k"))

        ' Sector 1 has GARFO and FACA, kept in the order they were added.
        ' glImprimirPontilhadoEntreItens puts dashes between them, but none after the last one.
        glListUtensilioSetor.Add(New Classes.UtensilioSetor With {.Qtde = 2, .Utensilio = "GARFO", .Setor = 1})
        glListUtensilioSetor.Add(New Classes.UtensilioSetor With {.Qtde = 3, .Utensilio = "COLHER", .Setor = 2})
        glListUtensilioSetor.Add(New Classes.UtensilioSetor With {.Qtde = 1, .Utensilio = "FACA", .Setor = 1})
        glImprimirPontilhadoEntreItens = True
        Assert.That(MontaImpressaoUtensiliosSTR(1), [Is].EqualTo(
            vbCrLf & "2 x GARFO" & vbCrLf & StrDup(48, "-") & vbCrLf &
            vbCrLf & "1 x FACA" & vbCrLf))
        ' A sector with no utensils gives an empty string, not a blank line.
        Assert.That(MontaImpressaoUtensiliosSTR(3), [Is].EqualTo(""))
    End Sub

    <Test>
    Public Sub LogotipoCentralizadoComEspacos()
        Using lLogo As New Bitmap(8, 24)
            Dim lBytes As Byte() = ConvertImagetoBytes(lLogo, 2)
            ' ESC @, ESC 3 24, the two spaces that centre the band, ESC * 33 and the width 8, 0.
            Assert.That(lBytes.Take(12), [Is].EqualTo(New Byte() {27, 64, 27, 51, 24, 32, 32, 27, 42, 33, 8, 0}))
            ' One band: 8 columns of 3 bytes, CR LF, then ESC 3 30.
            Assert.That(lBytes.Length, [Is].EqualTo(12 + 24 + 2 + 3))
        End Using
    End Sub

    <Test>
    Public Sub LinhasDoTicketDaBalancaNaPaginaEmQueCaem()
        ' Page 1 holds 100 units; page 2 starts at the entry at 110, so a line at 150 is drawn 40
        ' units down page 2.
        Dim lPilha As New PilhaADD With {.maxHeight = 100}
        lPilha.Clear()
        ' An entry at y 110, beyond maxHeight 100, starts page 2 there.
        lPilha.DrawString("", Nothing, Nothing, 0, 110, Nothing)
        lPilha.DrawLine(Pens.Black, 0, 150, 50, 150)
        Using lPagina As New Bitmap(60, 100), lGrafico As Graphics = Graphics.FromImage(lPagina)
            lGrafico.Clear(Color.White)
            Dim lEvento As New PrintPageEventArgs(lGrafico, Rectangle.Empty, Rectangle.Empty, Nothing)
            ' The first call returns False and the next two True. After them the page shows the
            ' line at 150 − 110 = 40, allowing one pixel each way.
            Assert.That(lPilha.PintaLinha(lEvento), [Is].False)
            Assert.That(lPilha.PintaLinha(lEvento) AndAlso lPilha.PintaLinha(lEvento), [Is].True)
            ' Only rows 39 to 41 of column 10 are dark, and at least one is.
            Assert.That(Enumerable.Range(0, 100).Where(Function(y) lPagina.GetPixel(10, y).R < 200), [Is].Not.Empty.And.All.InRange(39, 41))
        End Using
    End Sub

    <Test>
    Public Sub ValorTotalDaComandaComAdicionaisEPorSetor()
        Grava("TouchSetorProduto", False, "Produto", 10, "Terminal", 1, "Setor", 1)
        Grava("TouchSetorProduto", False, "Produto", 11, "Terminal", 1, "Setor", 2)
        Dim lItem As Long = GravaItem(300, 0, 10, 2, 10)
        Grava("ComandaItemObservacao", True, "ControleComanda", lItem, "ObservacaoCodigo", 1, "ValorSomSub", 1.5, "Qtde", 2)
        ' Product 11, in sector 2: 3 ordered, 1 already paid, so 2 are charged at 4.
        Grava("Comanda", True, "Comanda", 300, "Produto", 11, "Quantidade", 3, "QuantidadePaga", 1, "ValorUnitario", 4)
        GravaItem(301, 0, 10, 1, 50)

        ' 2 x (10 + 2 x 1,50) + (3 - 1 paid) x 4.
        Assert.That(RetornaValorTotalComandaTeleEntrega(0, 300), [Is].EqualTo(34))
        ' Sector 2 alone: (3 − 1) × 4 = 8.
        Assert.That(RetornaValorTotalComandaTeleEntrega(2, 300), [Is].EqualTo(8))
        pbComanda = 300
        ' RetornaValorTotalComanda takes the comanda from pbComanda and gives the same 34.
        Assert.That(RetornaValorTotalComanda(), [Is].EqualTo(34))
        ' A comanda with no items totals 0.
        Assert.That(RetornaValorTotalComandaTeleEntrega(0, 302), [Is].EqualTo(0))
    End Sub

    ''' <summary>
    ''' The ticket body's SQL (STUFF ... FOR XML, CONVERT) is T-SQL the stand-in cannot run, so the
    ''' tickets come out empty here: what is checked is the routing to each sector's printer and the
    ''' status the good print leaves.
    ''' </summary>
    <Test>
    Public Sub UmTicketPorSetorDaComandaEStatus20()
        ' Each sector gets its own listener, so the tickets can be counted per printer.
        Using lCozinha As New ImpressoraDeTeste, lBar As New ImpressoraDeTeste
            GravaImpressora(1, "COZINHA", lCozinha.Porta)
            GravaImpressora(2, "BAR", lBar.Porta)
            Grava("TouchSetorProduto", False, "Produto", 10, "Terminal", 1, "Setor", 1)
            Grava("TouchSetorProduto", False, "Produto", 11, "Terminal", 1, "Setor", 1)
            Grava("TouchSetorProduto", False, "Produto", 12, "Terminal", 1, "Setor", 2)
            GravaItem(900, 5, 10, 1, 30)
            GravaItem(900, 5, 11, 2, 8)
            GravaItem(900, 5, 12, 1, 6)
            GravaItem(901, 6, 10, 1, 30)
            glImprimirComandaTCPIP = True

            ' Comanda 900 is printed, giving one ticket per sector: products 10 and 11 go to the
            ' kitchen, product 12 to the bar.
            Imprimir_Comanda_Setor_TCPIP(900, 0, "0", 0)

            Assert.That(lCozinha.Textos(1).Single(), [Does].EndWith(CORTE))
            Assert.That(lBar.Textos(1).Single(), [Does].EndWith(CORTE))
            ' All three items of 900 move to status 20 with a production start time. Comanda 901,
            ' also with product 10, is untouched.
            Assert.That(Le("SELECT COUNT(*) FROM Comanda WHERE Comanda = 900 AND Status = 20 AND DataProducaoIni IS NOT NULL"), [Is].EqualTo(3))
            Assert.That(Le("SELECT Status FROM Comanda WHERE Comanda = 901"), [Is].EqualTo(0))

            ' The cancellation of one item: status 200 and a ticket on its sector's printer only.
            Dim lControle As Long = CLng(Le("SELECT Controle FROM Comanda WHERE Comanda = 900 AND Produto = 12"))
            ' Cancelling the bar item sends one more ticket to its sector's printer only.
            Imprimir_Cancelamento_Setor(lControle, 900)

            Assert.That(lBar.Textos(2).Count, [Is].EqualTo(2))
            ' Textos(2) waits up to its 5-second limit here, since the kitchen's second ticket
            ' never comes; the count stays 1.
            Assert.That(lCozinha.Textos(2).Count, [Is].EqualTo(1))
            Assert.That(Le("SELECT Status FROM Comanda WHERE Controle = " & lControle), [Is].EqualTo(200))
            ' The two kitchen items stay at 20.
            Assert.That(Le("SELECT COUNT(*) FROM Comanda WHERE Comanda = 900 AND Status = 20"), [Is].EqualTo(2))
        End Using
    End Sub

    <Test>
    Public Sub SequenciaDeComandasEmBrancoNaImpressoraDeTicket()
        Using lTicket As New ImpressoraDeTeste
            ' Sector 3 is a ticket printer (byTicket 1).
            GravaImpressora(3, "TICKET", lTicket.Porta, 1)
            glImprimirComandaTCPIP = True
            ' The first number is kept as text, "500".
            glTouchTerminalLimiteInferiorComandaInicial = "500"
            ' 501 has items: it is passed.
            GravaItem(501, 0, 10, 1, 1)

            ' Yields three tickets, from 500 on.
            Imprimir_Sequencia_Comandas(3, "NOME:" & vbCrLf, 1)

            Dim lTickets As List(Of String) = lTicket.Textos(3)
            Assert.That(lTickets.Count, [Is].EqualTo(3))
            Assert.That(lTickets(0), [Does].Contain("COMANDA: 500").And.Contain("NOME:").And.Contain("Terminal: 1").And.EndWith(CORTE))
            ' 501 is skipped, so the sequence goes on at 502 and 503, one ticket per connection.
            Assert.That(lTickets(1), [Does].Contain("COMANDA: 502"))
            Assert.That(lTickets(2), [Does].Contain("COMANDA: 503"))
        End Using
    End Sub

    <Test>
    Public Sub RelatorioDasMesasAbertas()
        Using lGeral As ImpressoraDeTeste = ImpressoraGeral()
            ' Table 5 has comandas 100 and 101; lItem has an extra worth 1.50 taken twice.
            Dim lItem As Long = GravaItem(100, 5, 10, 2, 10)
            Grava("ComandaItemObservacao", True, "ControleComanda", lItem, "ObservacaoCodigo", 1, "ValorSomSub", 1.5, "Qtde", 2)
            GravaItem(101, 5, 11, 1, 7)
            GravaItem(102, 12, 11, 1, 4)
            ' Delivery orders have no table.
            GravaItem(103, 0, 11, 1, 99)

            ' Goes to the general printer of sector 9 set up by ImpressoraGeral.
            Imprimir_Relatorio_Gerencial_Mesas_Abertas(1)

            Dim lRelatorio As String = lGeral.Textos(1).Single()
            Assert.That(lRelatorio, [Does].Contain("MESAS ABERTAS"))
            ' Table 5: 2 x (10 + 2 x 1,50) + 7.
            Assert.That(lRelatorio, [Does].Contain("MESA: 5 - 2 COMANDA(S)" & Space(18) & "R$ 33,00" & vbCrLf))
            ' Each table line is 48 wide: "MESA: 12 - 1 COMANDA(S)" is 23, plus 18 spaces and "R$
            ' 4,00" (7).
            Assert.That(lRelatorio, [Does].Contain("MESA: 12 - 1 COMANDA(S)" & Space(18) & "R$ 4,00" & vbCrLf))
            ' 33 + 4 = 37. Comanda 103, at table 0, is left out of both the lines and the total.
            Assert.That(lRelatorio, [Does].Contain("TOTAL: R$ 37,00").And.Not.Contain("MESA: 0"))
            Assert.That(lRelatorio, [Does].Contain("Terminal: 1").And.EndWith(CORTE))
        End Using
    End Sub

    <Test>
    Public Sub ConferenciaDaMesa()
        Using lGeral As ImpressoraDeTeste = ImpressoraGeral()
            GravaProdutos()
            Grava("TouchObservacao", False, "Codigo", 1, "Nome", "BACON")
            Dim lItem As Long = GravaItem(100, 5, 10, 2, 10)
            Grava("ComandaItemObservacao", True, "ControleComanda", lItem, "ObservacaoCodigo", 1, "ValorSomSub", 1.5, "Qtde", 2, "Tipo", 1)
            GravaItem(101, 5, 11, 1, 7)
            GravaItem(102, 6, 11, 1, 4)

            ' Conference of table 5, printed on the general printer.
            Imprimir_Gerencial_Conferencia_Comanda_Mesa(1, 5, 0)

            Dim lConferencia As String = lGeral.Textos(1).Single()
            Assert.That(lConferencia, [Does].Contain("CONFERENCIA DE MESA"))
            Assert.That(lConferencia, [Does].Contain("MESA: 5" & Space(29) & "COMANDA: 100"))
            Assert.That(lConferencia, [Does].Contain("MESA: 5" & Space(29) & "COMANDA: 101"))
            Assert.That(lConferencia, [Does].Contain("2 x X-BURGUER (R$ 10,00)").And.Contain("(2 x BACON)"))
            ' 2 × (10 + 2 × 1.50) = 26, right-aligned: 40 + 8 = 48.
            Assert.That(lConferencia, [Does].Contain(Space(40) & "R$ 26,00"))
            Assert.That(lConferencia, [Does].Contain("1 x REFRIGERANTE (R$ 7,00)"))
            ' 26 + 7 = 33. Comanda 102, at table 6, is not printed.
            Assert.That(lConferencia, [Does].Contain("TOTAL: R$ 33,00").And.Not.Contain("COMANDA: 102"))
        End Using
    End Sub

    <Test>
    Public Sub ConferenciaVemBuscarComCodigoDoPedido()
        Using lGeral As ImpressoraDeTeste = ImpressoraGeral()
            ' Only with this flag does the conference carry a barcode.
            glImprimirBarcodeNaConferencia = True

            ' Delivery number 0 and pickup order 77.
            Imprimir_Conferencia_Comanda_TeleEntrega_VemBuscar(0, 77, True)

            ' No delivery number: the barcode carries the pickup order's number.
            Assert.That(lGeral.Textos(1).Single(), [Does].Contain(GS & "kI" & Chr(4) & "{A77"))
        End Using
    End Sub

    <Test>
    Public Sub TransferenciasEntreMesas()
        Using lGeral As ImpressoraDeTeste = ImpressoraGeral()
            GravaProdutos()
            Dim lItem1 As Long = GravaItem(200, 8, 10, 2, 10)
            Dim lItem2 As Long = GravaItem(200, 8, 11, 1, 7)
            GravaItem(200, 8, 11, 3, 7)
            ' Two of comanda 200's items came from comanda 150 at table 3; the third item has no
            ' transfer row.
            Grava("ComandaTransferencia", False, "ControleComanda", lItem1, "ComandaOrigem", 150, "MesaOrigem", 3)
            Grava("ComandaTransferencia", False, "ControleComanda", lItem2, "ComandaOrigem", 150, "MesaOrigem", 3)

            Imprimir_Gerencial_Transferencias(1)

            Dim lTransferencias As String = lGeral.Textos(1).Single()
            Assert.That(lTransferencias, [Does].Contain("TRANSFERENCIAS"))
            ' A bold line from origin to destination, then each transferred item with its
            ' quantity.
            Assert.That(lTransferencias, [Does].Contain(MudaFonte_ESC_POS("MESA 3 COMANDA 150 >> MESA 8 COMANDA 200", True) & vbCrLf &
                                                        "2 x X-BURGUER" & vbCrLf & "1 x REFRIGERANTE" & vbCrLf))
            ' An item with no transfer row is not printed.
            Assert.That(lTransferencias, [Does].Not.Contain("3 x REFRIGERANTE"))
        End Using
    End Sub

    <Test>
    Public Sub PedidoDoSiteConfirmadoOuRecusado()
        ' The time written to each accepted order.
        glTempoMedioProducao = 35
        For Each lPedido As Integer In {950, 951}
            ' Two website orders (Origem 1), both not yet handled (StatusPedido 0), each with two
            ' items.
            Grava("ComandaTeleEntrega", True, "ComandaTeleEntrega", lPedido, "Origem", 1, "StatusPedido", 0, "TeleEntrega", "1")
            GravaItem(lPedido, 0, 10, 1, 20)
            GravaItem(lPedido, 0, 11, 2, 5)
        Next

        ' 951 is refused first, so the automatic acceptance confirms only 950.
        RecusarPedido(951)
        AceitarPedidoAutomatico()
        ' The sound it starts is stopped by a 6-second timer of the window's dispatcher, which no test runs.
        TimerRefreshTimeSOMTick(Nothing, EventArgs.Empty)

        Assert.That(Le("SELECT StatusPedido FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = 950"), [Is].EqualTo(20))
        ' TempoPedido is taken from glTempoMedioProducao.
        Assert.That(Le("SELECT TempoPedido FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = 950"), [Is].EqualTo(35))
        ' Both items of 950 are closed, sent and at status 20.
        Assert.That(Le("SELECT COUNT(*) FROM Comanda WHERE Comanda = 950 AND Encerrada = 1 AND Enviado = 1 AND Status = 20"), [Is].EqualTo(2))
        ' The refused order is not confirmed: it stays refused, its items closed and cancelled.
        Assert.That(Le("SELECT StatusPedido FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = 951"), [Is].EqualTo(10))
        ' Both items of 951 are closed with status 200.
        Assert.That(Le("SELECT COUNT(*) FROM Comanda WHERE Comanda = 951 AND Encerrada = 1 AND Status = 200"), [Is].EqualTo(2))
    End Sub
End Class

''' <summary>The printing settings the printing tests start from.</summary>
Friend Module ConfiguracaoImpressao
    ''' <summary>The printing settings back to what a terminal has with no settings, in pt-BR.</summary>
    Public Sub ImpressaoPadrao()
        ' pt-BR makes values come out with a decimal comma, as in "R$ 12,75" in the expected
        ' texts.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        glTerminal = 1
        glUF = ""
        glVendedor = 0
        glImprimirComandaTCPIP = False
        glImprimirValoresETotais = False
        glImprimirItensNegrito = False
        glImprimirItensComDuplaAltura = False
        glImprimirItensComDuplaLargura = False
        glImprimirAdicionaisNegrito = False
        glImprimirAdicionaisNovaLinha = False
        glImprimirObsNegrito = False
        glImprimirPontilhadoEntreItens = False
        glImprimirSequencialDia = False
        glImprimirTituloCabecalhoTCPIP = False
        glImprimirComandaTCPIPItemAItem = False
        glImprimirUtensiliosJuntoItensSetor = False
        glUtilizarProdutoComAreas = False
        glAvancarCabecalhoLinhas = 0
        glAvancarRodapeLinhas = 0
        glCaminhoLogo = ""
        glImpressoraGeral = 0
        glImprimirBarcodeNaConferencia = False
        glTouchTerminalLimiteInferiorComandaInicial = ""
        glTempoMedioProducao = 0
        ' The utensil test adds to this shared list, so it is emptied here.
        glListUtensilioSetor.Clear()
        ' pbComanda is read by RetornaValorTotalComanda and AbrirComanda, so it goes back to 0.
        pbComanda = 0
    End Sub
End Module
