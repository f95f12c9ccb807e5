' Printing support for the touch terminal, plus a few helpers it depends on. It downloads product
' thumbnails into a local Imagens folder and formats receipt text by centring, wrapping and
' justifying it to a 48-column line. It builds ESC/POS byte sequences for font modes, paper cut
' and raster images, and previews a receipt string on screen with the control codes removed. It
' opens a TCP client with a timeout through a callback and module-level state. It marks a comanda
' as in production and opens the table items screen. The preview and the TCP connect each pass
' data between a caller and a callback through module fields, so each handles one job at a time.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Imports TouchTerminalVenda.DialogTypes
Imports System.Windows.Controls
Imports System.Security.Permissions
Imports System.Windows.Threading
Imports System.Windows

Partial Module Module3

    Public pbPrintFont As Font
    Public pbPrintMesa As String
    Public pbPrintComanda As String
    Public pbPrintQtdeItens As Double
    Public pbPrintItem As String
    Public pbPrintAdicionais As String
    Public pbPrintObs As String
    Public pbPrintDataHora As String
    Public pbPrintSetor As Integer
    ''' <summary>
    ''' Holds the cleaned receipt text that Imprimir_Debugger stores and MostraImpressao_TCPIP_Debug
    ''' draws; it is read when the page is rendered, so it must be set before the preview opens.
    ''' </summary>
    Private fStrDebug As String

    ''' <summary>
    ''' Lists the type-0 product files whose product is linked to an active touch category item, and
    ''' builds each thumbnail URL on the server side. Every tn_ file is downloaded into Imagens, one
    ''' row at a time. A failed download is logged and the loop goes on; if byObj is given, its Text
    ''' shows the percentage done.
    ''' </summary>
    Public Sub CopiaImagensProdutoArquivo(Optional byObj As Object = Nothing)
        Dim lo As New CentralCompumate.Net.Recordset
        Dim lcArq As String
        Dim lnArq As Integer
        Dim lcLink As String

        ' The folder is relative to the process working directory, not to the executable, so a
        ' changed current directory sends images elsewhere.
        lcArq = Directory.GetCurrentDirectory
        lcArq &= "\Imagens"

        If Not Directory.Exists(lcArq) Then
            Directory.CreateDirectory(lcArq)
        End If

        lcLink = glCommander.URL
        If Right(lcLink, 1) = "\" Then
            lcLink = Left(lcLink, lcLink.Length - 1)
        End If

        ' Single quotes in the URL are doubled so it can sit inside a SQL string literal; the
        ' server then concatenates URL + "/Sinc/ProdutoArquivo/tn_" + Arquivo into CaminhoArquivo.
        glSQL1 = "Select distinct('tn_' + Arquivo) As Arquivo, (" &
                "'" & Replace(lcLink, "'", "''") & "/Sinc/ProdutoArquivo/tn_'" &
                " + (produtoarquivo.Arquivo)) as CaminhoArquivo" &
                ", Produto.Codigo, Produto.Nome "

        glSQL1 = glSQL1 &
            "From Produto " &
            "Inner Join ProdutoArquivo on produtoarquivo.produto = produto.codigo And produtoarquivo.tipo = 0 " &
            "Inner Join TouchProdutoCategoriaItem on TouchProdutoCategoriaItem.Produto = ProdutoArquivo.Produto and TouchProdutoCategoriaItem.InativoLocal = 0 "

        lo.OpenService(glSQL1, "Produto", "GERAL", False, True, 0)

        While Not lo.EOF
            If Not File.Exists(lcArq & "\" & lo!Arquivo) Then
                Try
                    My.Computer.Network.DownloadFile(lo!CaminhoArquivo, lcArq & "\" & lo!Arquivo)
                Catch ex As Exception
                    glCommander.GravarLog("Erro copiando arquivo [(" & lo!CaminhoArquivo & ") - (Produto " & lo!Codigo & " - " & lo!Nome & ")] erro (" & ex.Message & ")", True, "", "")
                End Try
            Else
                ' An existing thumbnail is downloaded again beside it and replaced only once the
                ' new copy has come, so each run refreshes every image and a failure keeps the old.
                Try
                    ' This overload takes user, password, showUI, a timeout of 100000 ms and
                    ' overwrite=True, so a .tmp file left by an earlier failed run is simply
                    ' replaced.
                    My.Computer.Network.DownloadFile(lo!CaminhoArquivo, lcArq & "\" & lo!Arquivo & ".tmp", "", "", False, 100000, True)
                    File.Delete(lcArq & "\" & lo!Arquivo)
                    File.Move(lcArq & "\" & lo!Arquivo & ".tmp", lcArq & "\" & lo!Arquivo)
                Catch ex As Exception
                    glCommander.GravarLog("Erro copiando arquivo [(" & lo!CaminhoArquivo & ") - (Produto " & lo!Codigo & " - " & lo!Nome & ")] erro (" & ex.Message & ")", True, "", "")
                End Try

            End If

            ' The loop runs on the UI thread; DoEvents lets the progress label repaint and the
            ' window respond between downloads.
            System.Windows.Forms.Application.DoEvents()

            If Not byObj Is Nothing Then
                lnArq += 1
                ' lnArq counts processed rows, e.g. 3 of 8 rows gives 37.5, which CInt rounds to
                ' 38; byObj is late-bound and only needs a Text property.
                byObj.Text = Convert.ToString(CInt(lnArq / lo.RecordCount * 100)) & " %"
            End If

            lo.MoveNext()
        End While

    End Sub

    ''' <summary>
    ''' Returns "" for empty or blank text, or TamLinha spaces when CFixo_se_vazio is set. Otherwise
    ''' it puts floor(free/2) spaces on each side of the trimmed text and passes the result to CFixo
    ''' at TamLinha. For "ABC" at width 10: free 7, 3 spaces each side, 9 chars. Text longer than
    ''' the line gives a negative EspAntes and is passed through unpadded.
    ''' </summary>
    Public Function CentralizarTexto(Texto As String, Optional TamLinha As Integer = 48, Optional CFixo_se_vazio As Boolean = False) As String
        If Len(Trim(Texto)) = 0 Then
            CentralizarTexto = ""
            If CFixo_se_vazio Then CentralizarTexto = Space(TamLinha)
            Exit Function
        End If
        Dim EspLivre, EspAntes As Integer
        Dim TextoCentral As String
        EspLivre = TamLinha - Len(Trim(Texto))
        EspAntes = Int(EspLivre / 2)
        If EspAntes > 0 Then
            TextoCentral = New String(" "c, EspAntes) & Trim(Texto) & New String(" "c, EspAntes)
        Else
            TextoCentral = Trim(Texto)
        End If
        CentralizarTexto = glCommander.CFixo(TextoCentral, TamLinha, "T")
    End Function

    ''' <summary>
    ''' Counts non-overlapping, case-sensitive occurrences as the number of Split pieces minus one,
    ''' e.g. "a,b,c" with "," gives 3 pieces and so 2. An empty StringToFind makes Len zero and
    ''' returns 0.
    ''' </summary>
    Function InstanceCount(ByVal StringToSearch As String, ByVal StringToFind As String) As Long
        InstanceCount = 0

        'Conta alguma/qualquer substring que vc queira encontrar na string
        If Len(StringToFind) Then InstanceCount = UBound(Split(StringToSearch, StringToFind, , CompareMethod.Binary))
    End Function

    ''' <summary>
    ''' Removes the paper-cut sequence made by CortaPapel and the ESC ! modes 0, 8, 24 and 56 (bold,
    ''' bold+double height, bold+double height+double width), and keeps the result in fStrDebug. It
    ''' then shows a maximized modal preview of it. Other ESC ! modes, such as underline, stay in
    ''' the text.
    ''' </summary>
    Public Sub Imprimir_Debugger(Message As String)
        Dim MostraImpressao As New System.Windows.Forms.PrintPreviewDialog
        Dim ImprimeImpressao As New PrintDocument
        Dim lcString As String

        lcString = Message
        lcString = Replace(lcString, Chr(29) & "VB" & Chr(0), "")
        lcString = Replace(lcString, Chr(27) & "!" & Chr(0), "")
        lcString = Replace(lcString, Chr(27) & "!" & Chr(24), "")
        lcString = Replace(lcString, Chr(27) & "!" & Chr(8), "")
        lcString = Replace(lcString, Chr(27) & "!" & Chr(56), "")

        fStrDebug = lcString

        ' StandardPrintController renders the preview without the printing-status dialog.
        ImprimeImpressao.PrintController = New System.Drawing.Printing.StandardPrintController
        Dim lcQtdeLinhas As Integer
        lcQtdeLinhas = InstanceCount(lcString, vbCrLf)
        ' PaperSize is in hundredths of an inch: 2.85 in wide and 10.5 hundredths per CRLF, so 40
        ' lines give a 420 (4.2 in) page; text with no CRLF gives a zero-height page.
        ImprimeImpressao.DefaultPageSettings.PaperSize = New PaperSize("Comanda", 285, CInt((lcQtdeLinhas * 10.5)))

        AddHandler ImprimeImpressao.PrintPage, AddressOf MostraImpressao_TCPIP_Debug

        With MostraImpressao
            .StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            .Document = ImprimeImpressao
            .WindowState = System.Windows.Forms.FormWindowState.Maximized
            .PrintPreviewControl.Zoom = 1
            .Text = "Comanda"
            .PrintPreviewControl.Zoom = 2
            .ShowDialog()
        End With
        ' Both objects are disposed only after ShowDialog returns, because the preview renders the
        ' document while it is open.
        MostraImpressao.Dispose()
        ImprimeImpressao.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the ESC ! n print-mode byte from flag bits: 8 bold, 16 double height, 32 double
    ''' width, 128 underline. Bold + double height gives 24. The text is followed by ESC ! 0 so the
    ''' mode does not carry into later text; with no flags set, the text comes back unchanged.
    ''' </summary>
    Public Function MudaFonte_ESC_POS(byTexto As String, Optional enfatizado As Boolean = False, Optional duplaAltura As Boolean = False, Optional duplaLargura As Boolean = False, Optional sublinhado As Boolean = False) As String
        MudaFonte_ESC_POS = byTexto

        Dim lnModo As Integer

        lnModo = 0
        If enfatizado Then lnModo += 8        'Negrito
        If duplaAltura Then lnModo += 16      'Dupla Altura
        If duplaLargura Then lnModo += 32     'Dupla Largura
        If sublinhado Then lnModo += 128      'Sublinhado

        If enfatizado Or duplaAltura Or duplaLargura Or sublinhado Then
            MudaFonte_ESC_POS = Chr(27) & "!" & ChrW(lnModo) & MudaFonte_ESC_POS
            MudaFonte_ESC_POS &= Chr(27) & "!" & Chr(0)
        End If
    End Function

    ''' <summary>
    ''' Only comandas still in status 0 move to 20 and get the server's GetDate as production start,
    ''' so printing again does not reset the start time.
    ''' </summary>
    Public Sub MudaStatusComandaImpressa(byComanda As Double)
        Dim lo As New CentralCompumate.Net.Recordset

        glSQL1 = "Update Comanda set Status = 20, DataProducaoIni = GetDate() where Comanda = " & byComanda & " and Status = 0"
        lo.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
    End Sub

    ''' <summary>
    ''' Draws all of fStrDebug from the top-left corner in one call on a single page; Courier New is
    ''' monospaced, so the 48-column layout keeps its alignment.
    ''' </summary>
    Public Sub MostraImpressao_TCPIP_Debug(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim formato As New StringFormat()

        formato.Alignment = StringAlignment.Near
        Using lFonte As New Font("Courier New", 6.8)
            ev.Graphics.DrawString(fStrDebug, lFonte, Brushes.Black, 0, 0, formato)
        End Using
    End Sub

    ''' <summary>
    ''' Produces ESC/POS raster bytes. ESC @ resets the printer, and ESC 3 24 sets line spacing to
    ''' 24 dots so consecutive bands touch. Each 24-row band is sent as ESC * 33 (24-dot double
    ''' density) with the width as two bytes, then three bytes per column. At the end, line spacing
    ''' is set to 30.
    ''' </summary>
    Public Function ConvertImagetoBytes(ByVal BM As Drawing.Bitmap, Optional byEspacosCentralizar As Integer = 0) As Byte()
        Dim bmData As BitMapData = GetBitmapData(BM)
        Dim memStream As New MemoryStream()
        Dim binWriter As New BinaryWriter(memStream)

        'cria stream vazia a ser retornada com um array de bytes
        'set para inicializar a impressora
        binWriter.Write(ChrW(27))
        binWriter.Write(ChrW(64)) 'ESC (@)
        binWriter.Write(ChrW(27))
        binWriter.Write(ChrW(51)) ' = "3"
        ' Chars below 128 are written by BinaryWriter's default UTF-8 encoding as one byte each,
        ' and CByte writes a raw byte, so the stream matches the printer's byte protocol.
        binWriter.Write(CByte(24))

        Dim Linha As Integer = 0

        While Linha < bmData.Height
            Dim bytesImagem() As Byte

            ' Each band starts after byEspacosCentralizar spaces, which centre the image on the line.
            If byEspacosCentralizar > 0 Then
                For x = 1 To byEspacosCentralizar
                    binWriter.Write(CChar(" "))
                Next
            End If

            binWriter.Write(ChrW(27))
            binWriter.Write(ChrW(42)) ' = "*"
            binWriter.Write(CByte(33))
            ' GetBytes is little-endian, so the first two bytes are nL and nH; a width of 384
            ' gives 0x80, 0x01.
            bytesImagem = System.BitConverter.GetBytes(bmData.Width)

            binWriter.Write(bytesImagem(0))
            binWriter.Write(bytesImagem(1))

            ' For each column, three bytes each carry 8 vertical dots, with the top dot in the
            ' high bit. Linha is a multiple of 24, so for Linha=24, l=1 and i=2 the source row is
            ' (3+1)*8+2 = 34. Rows past the bitmap's bottom fail the Dots.Length test and print
            ' white.
            For x = 0 To bmData.Width - 1
                Dim l As Integer = 0
                Do
                    Dim data As Byte = 0

                    For i As Integer = 0 To 7
                        Dim iPos As Integer = (Linha \ 8 + l) * 8 + i
                        ' calculate the index in the byte array
                        Dim aPos As Integer = iPos * bmData.Width + x
                        ' get the bit at aPos, iff aPos is inside the byte array
                        Dim black As Boolean = If(aPos < bmData.Dots.Length, bmData.Dots(aPos), False)
                        ' set the bit in data at position i to value black
                        data = data Or CByte(If(black, 1, 0) << (7 - i))
                    Next

                    binWriter.Write(data)
                    l += 1
                Loop While l <= 2
            Next
            ' advance to the next line
            Linha += 24
            ' The CRLF after each band feeds the paper by the 24-dot line spacing set above.
            binWriter.Write(vbCrLf.ToCharArray())
        End While
        binWriter.Write(ChrW(27))
        binWriter.Write(ChrW(51)) ' = "3"
        binWriter.Write(CByte(30))
        binWriter.Flush()

        Return memStream.ToArray()
    End Function

    ''' <summary>
    ''' Flattens the bitmap into a row-major BitArray, with index y*Width + x, which
    ''' ConvertImagetoBytes relies on. Luminance is 0.3R + 0.59G + 0.11B, and only values below 200
    ''' become black dots. RGB(200,200,200) gives 200 and prints white.
    ''' </summary>
    Private Function GetBitmapData(ByVal BM As Drawing.Bitmap) As BitMapData
        Dim threshold As Integer = 200
        Dim index As Integer = 0
        Dim dimensions As Integer = BM.Width * BM.Height
        Dim dotBits As New BitArray(dimensions)

        For y As Integer = 0 To BM.Height - 1
            For x As Integer = 0 To BM.Width - 1

                Dim pixelColor As Drawing.Color = BM.GetPixel(x, y)
                Dim luminance As Integer = CInt(pixelColor.R * 0.3 + pixelColor.G * 0.59 + pixelColor.B * 0.11)
                dotBits(index) = (luminance < threshold)
                index += 1
            Next
        Next

        Dim bmd As New BitMapData()
        bmd.Dots = dotBits
        bmd.Width = CShort(BM.Width)
        bmd.Height = CShort(BM.Height)

        Return bmd
    End Function

    ''' <summary>
    ''' State shared between ConnectIP and CallBackMethodIP: the event wakes the waiting caller, and
    ''' the flag and exception carry the outcome.
    ''' </summary>
    Private ReadOnly TimeoutObject As New ManualResetEvent(False)
    Private IsConnectionSuccessful As Boolean = False
    Private lastSocketException As Exception
    Private fClienteIP As TcpClient

    ''' <summary>
    ''' Starts an asynchronous connect and waits up to timeoutMSec for the callback. On success it
    ''' returns the open client, which the caller then owns. On a failed connect it closes the
    ''' client and rethrows the captured exception; on timeout it closes the client and throws
    ''' TimeoutException.
    ''' </summary>
    Public Function ConnectIP(serverip As String, serverPort As Integer, timeoutMSec As Integer) As TcpClient
        TimeoutObject.Reset()
        lastSocketException = Nothing

        Dim client As New TcpClient()
        ' Records the current attempt so CallBackMethodIP can tell its callback from that of an
        ' earlier attempt.
        fClienteIP = client
        client.BeginConnect(serverip, serverPort, New AsyncCallback(AddressOf CallBackMethodIP), client)

        If TimeoutObject.WaitOne(timeoutMSec, False) Then
            If IsConnectionSuccessful Then
                Return client
            Else
                client.Close()
                Throw lastSocketException
            End If
        Else
            ' A callback that comes after the timeout has its Set cleared by the Reset at the start
            ' of the next call; once that call has set fClienteIP, the callback is ignored.
            client.Close()
            Throw New TimeoutException("Impressora com problemas!")
        End If
    End Function

    Private Sub CallBackMethodIP(asyncResult As IAsyncResult)
        ' Identity check: a callback for a client that is no longer the current attempt leaves the
        ' shared state and the event untouched.
        If asyncResult.AsyncState IsNot fClienteIP Then Exit Sub
        Try
            IsConnectionSuccessful = False
            Dim client = DirectCast(asyncResult.AsyncState, TcpClient)

            If client IsNot Nothing AndAlso client.Client IsNot Nothing Then
                ' EndConnect raises the socket error of a refused or unreachable connect, which
                ' the Catch stores for ConnectIP to rethrow.
                client.EndConnect(asyncResult)
                IsConnectionSuccessful = True
            Else
                IsConnectionSuccessful = False
            End If
        Catch ex As Exception
            IsConnectionSuccessful = False
            lastSocketException = ex
        Finally
            ' Set runs on every path past the identity check, so a waiting ConnectIP is always
            ' woken by its own callback.
            TimeoutObject.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Opens a modal screen owned by byWindow, so it stays above the caller: the site orders screen
    ''' when glMesaItens is TipoMesa.Site, otherwise the table items screen.
    ''' </summary>
    Public Sub AbrirTelaMesaItens(byWindow As Window)
        If glMesaItens = Enums.TipoMesa.Site Then
            ' The site orders screen requires this permission check before it opens.
            If Not OperadorPodeExcluirItem() Then
                ExibeMensagem("Operador Não tem Permissão para CONFIRMAR/RECUSAR pedidos realizados pelo site.", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Alerta)
                Exit Sub
            End If

            Dim frmMesaItens As New SiteItens
            frmMesaItens.Owner = byWindow
            frmMesaItens.ShowDialog()
        Else
            Dim frmMesaItens As New MesaItens
            frmMesaItens.Owner = byWindow
            frmMesaItens.ShowDialog()
        End If
    End Sub

    Private Function QuebraLinha(byTexto As String, byTamanhoTexto As Integer, Optional byTamanhoLinha As Integer = Nothing, Optional byAlinhamento_T_N As String = "T") As String
        QuebraLinha = ""

        If byTamanhoLinha = Nothing Then byTamanhoLinha = byTamanhoTexto

        Dim lnX As Long
        For lnX = 1 To Len(byTexto) Step byTamanhoTexto
            If QuebraLinha <> "" Then QuebraLinha &= vbCrLf
            ' A chunk starting with a space skips it; because lnX is the loop variable, every
            ' later chunk also starts one char further, e.g. "ABCD EFGH" at size 4 gives "ABCD"
            ' and "EFGH".
            If Mid(byTexto, lnX, 1) = " " Then lnX += 1
            If byTamanhoTexto = byTamanhoLinha Then
                QuebraLinha &= glCommander.CFixo(Mid(byTexto, lnX, byTamanhoTexto), byTamanhoLinha, byAlinhamento_T_N)
            ElseIf lnX = 1 And byTamanhoTexto <> byTamanhoLinha Then
                QuebraLinha &= Mid(byTexto, lnX, byTamanhoTexto)
            Else
                If byAlinhamento_T_N = "T" Then
                    QuebraLinha = QuebraLinha & Space(byTamanhoLinha - byTamanhoTexto) & Mid(byTexto, lnX, byTamanhoTexto)
                Else
                    QuebraLinha = QuebraLinha & Mid(byTexto, lnX, byTamanhoTexto) & Space(byTamanhoLinha - byTamanhoTexto)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Word-wraps a paragraph to byNumeroColunas minus a left indent and pads each full line with
    ''' extra spaces. The last line is left ragged. byEspacoPrimeiraLinha indents the first line,
    ''' the first byQtdePalavrasNaoJustifica words keep single spacing, and byValorUnitario is
    ''' right-aligned at column 48 on the first line.
    ''' </summary>
    Public Function Justifica(byParagrafo As String,
            Optional byNumeroColunas As Integer = 48,
            Optional byEspacoPrimeiraLinha As Integer = 0,
            Optional byQtdePalavrasNaoJustifica As Integer = 0,
            Optional byQtdeEspacosComecoLinhas As Integer = 0,
            Optional byValorUnitario As String = "") As String
        Dim fParagrafo As String = ""
        Dim PalavrasNaoJustifica As String = ""
        Dim pos As Integer
        Dim linhas() As String

        ReDim linhas(0)

        If byEspacoPrimeiraLinha > 0 Then
            ' "@" followed by "#"s, as many chars as the indent, is glued to the first word so the
            ' indent counts toward line width; these chars are replaced with spaces when the lines
            ' are joined.
            fParagrafo = "@"
            For i = 2 To byEspacoPrimeiraLinha
                fParagrafo &= "#"
            Next
        End If

        byParagrafo = Trim(byParagrafo)
        byParagrafo = byParagrafo.Replace("\", " ")

        Dim palavras() As String
        palavras = Split(byParagrafo, " ")

        Dim p As Integer
        On Error Resume Next
        palavras(0) = fParagrafo & palavras(0)
        ' From here any runtime error jumps to Trata_Erro.
        On Error GoTo Trata_Erro

        fParagrafo = ""

        Dim y As Integer = 0
        For p = 0 To UBound(palavras) 'pars each word of the text
            ' The strict < leaves room for the joining space: at width 48, a 40-char line plus a
            ' 7-char word gives 47 < 48, and the new line is exactly 48.
            If Len(palavras(p)) + Len(fParagrafo) < byNumeroColunas - byQtdeEspacosComecoLinhas Then 'if the current line len < max line len then add a word and a space to it
                fParagrafo = Trim(fParagrafo & " " & palavras(p))

                If p < byQtdePalavrasNaoJustifica Then PalavrasNaoJustifica = Trim(PalavrasNaoJustifica & " " & palavras(p))

            Else
                ' Stepping p back makes the For's Next read the same word again as the first word
                ' of the next line.
                p = p - 1

                Dim lnTamLinha As Integer
                lnTamLinha = Len(fParagrafo)

                Dim lnPosAux As Integer
                If Len(PalavrasNaoJustifica) > 0 Then
                    lnPosAux = Len(PalavrasNaoJustifica)
                Else
                    lnPosAux = 1
                End If

                pos = lnPosAux

                ' Adds one space per missing column. Each pass finds the next space from pos,
                ' doubles it and skips past the pair. When no space is left, it starts again after
                ' the unjustified words, so padding goes round the gaps in turn. "A B C" at width
                ' 7 becomes "A  B  C".
                For x = 1 To byNumeroColunas - byQtdeEspacosComecoLinhas - lnTamLinha
                    If InStr(pos, fParagrafo, " ", vbTextCompare) Then  'find where the next space in the text is
                        pos = InStr(pos, fParagrafo, " ", vbTextCompare)
                    Else
                        pos = lnPosAux
                        pos = InStr(pos, fParagrafo, " ", vbTextCompare)
                    End If

                    ' p now indexes the last word on the line, so lines that end before word
                    ' byQtdePalavrasNaoJustifica are not padded.
                    If p >= byQtdePalavrasNaoJustifica Then
                        fParagrafo = Left(fParagrafo, pos) & Mid(fParagrafo, pos, Len(fParagrafo)) 'so espand the line if it is not on the list of word that has to be ignored
                        pos += 2
                    End If
                Next

                ' linhas grows by one per emitted line, which keeps slot y free for the trailing
                ' partial line.
                ReDim Preserve linhas(UBound(linhas) + 1)

                ' The first line totals 48 columns: indent + (cols - indent) + (48 - cols - len) +
                ' len. With cols 38, indent 2 and "12,50", that is 2 + 36 + 5 + 5.
                If byValorUnitario <> "" And y = 0 Then
                    linhas(y) = StrDup(byQtdeEspacosComecoLinhas, " ") _
                    & fParagrafo _
                    & StrDup(48 - byNumeroColunas - Len(byValorUnitario), " ") _
                    & byValorUnitario & vbCrLf
                Else
                    linhas(y) = StrDup(byQtdeEspacosComecoLinhas, " ") & fParagrafo & vbCrLf
                End If

                y = y + 1

                fParagrafo = ""
            End If
        Next

        ' y = 0 means the whole paragraph fitted on one unpadded line, so the price is placed
        ' using the line's real length; in the multi-line case the last line gets no price.
        If y = 0 Then
            If byValorUnitario <> "" Then
                linhas(y) = StrDup(byQtdeEspacosComecoLinhas, " ") _
                    & fParagrafo _
                    & StrDup(48 - byQtdeEspacosComecoLinhas - Len(fParagrafo) - Len(byValorUnitario), " ") _
                    & byValorUnitario
            Else
                linhas(y) = StrDup(byQtdeEspacosComecoLinhas, " ") & fParagrafo
            End If
        Else
            linhas(y) = StrDup(byQtdeEspacosComecoLinhas, " ") & fParagrafo
        End If

        fParagrafo = ""

        For i = 0 To UBound(linhas)
            If i = 0 Then
                ' Swaps the placeholder chars for spaces, e.g. with an indent of 3, "@##Texto"
                ' becomes "   Texto".
                fParagrafo = Space(byEspacoPrimeiraLinha) & Right(linhas(i), Len(linhas(i)) - byEspacoPrimeiraLinha)
            Else
                fParagrafo = fParagrafo & linhas(i)
            End If
        Next

        Justifica = fParagrafo

    Exit Function
' Reached only through On Error. When nothing was assembled, or the line is the "CLIENTE/FONE:"
' label, it returns the original text cut to the usable width minus 3, plus "..."; with all widths
' at 48/0 that is 45 chars. Otherwise the function returns Nothing.
Trata_Erro:
        If fParagrafo = "" Or fParagrafo = "CLIENTE/FONE:" Then
            If byParagrafo <> "" Then
                fParagrafo = Left(byParagrafo, byNumeroColunas - byEspacoPrimeiraLinha - byQtdeEspacosComecoLinhas - byQtdePalavrasNaoJustifica - 3) & "..."
                Justifica = fParagrafo
            End If
        End If
    End Function

    ''' <summary>
    ''' GS V 0 is the ESC/POS full paper cut, the same sequence Imprimir_Debugger strips before
    ''' previewing.
    ''' </summary>
    Public Function CortaPapel(Optional byModelo As String = "") As String
        CortaPapel = Chr(29) & "VB" & Chr(0)
    End Function

    Public Sub VerificaImprimir()
        CarregaImpressoraLocal()
    End Sub

End Module
