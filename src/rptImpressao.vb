' Lays out and prints a single ticket on the printer named by glImpressora_Local_USB.
' ImprimirTexto checks the printer, ProcessarTexto lays out the logo, title, barcode, product
' boxes and footer, and the PrintPage handler replays that layout page by page. Layout never draws
' directly: each image, string and line is queued as a Pilha entry in the module-level fPilha,
' placed by a running Y in document coordinates. PilhaADD later paints the entries in order,
' subtracting a page offset and ending a page when an entry would pass maxHeight. fPilha must be
' created and filled before the document prints, so only one ticket can be in flight at a time.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Module rptImpressao

    Private ReadOnly fControle As Double
    Private ReadOnly fVersao As String
    ''' <summary>
    ''' Shared between the layout pass and the PrintPage handler. ImprimirTexto replaces it with a
    ''' new queue for each ticket, so entries from an earlier ticket are never repainted.
    ''' </summary>
    Private fPilha As PilhaADD
    Private ReadOnly fContingencia As Boolean
    Private ReadOnly fViaEstabelecimento As Boolean
    Private ReadOnly fCasasDecimaisNFCe As Byte
    Private ReadOnly fQtdeCaracteres As Integer = 40

    Private fCaneta As Pen
    Private fFonteArial8 As Font
    Private fFonteArialBold6 As Font
    Private fFonteArialBold7 As Font
    Private fFonteArialBold8 As Font
    Private fFonteArialBold10 As Font
    Private fFonteCourierNewBold7 As Font
    Private fFonteCourierNewBold8 As Font
    Private fFonteCourierNewBold10 As Font
    Private fFonteCourierNewBold12 As Font
    Private fFonteCourierNewBold14 As Font

    ''' <summary>
    ''' These format objects are shared by every queued string. Queued entries hold references to
    ''' them, not copies, so changing one here would affect every entry that uses it.
    ''' </summary>
    Private ReadOnly fAlinhamentoCentro As New StringFormat
    Private ReadOnly fAlinhamentoDireita As New StringFormat
    Private ReadOnly fAlinhamentoEsquerda As New StringFormat

    ''' <summary>
    ''' Vertical steps in page drawing units, paired with font sizes in ImprimeProduto: 10 for 8 pt,
    ''' 15 for 10 pt, 18 for 12 pt and 20 for 14 pt.
    ''' </summary>
    Private ReadOnly fEspacamentoEntreLinhas10 As Integer = 10
    Private ReadOnly fEspacamentoEntreLinhas12 As Integer = 12
    Private ReadOnly fEspacamentoEntreLinhas15 As Integer = 15
    Private ReadOnly fEspacamentoEntreLinhas18 As Integer = 18
    Private ReadOnly fEspacamentoEntreLinhas20 As Integer = 20

    ''' <summary>
    ''' Alignment is reassigned on every call, which has no further effect after the first. The
    ''' fonts sit behind the pen check, so an existing pen implies that all the fonts exist too.
    ''' </summary>
    Private Sub CarregaVariaveis()

        fAlinhamentoCentro.Alignment = StringAlignment.Center
        fAlinhamentoDireita.Alignment = StringAlignment.Far

        ' The pen and fonts never change, so they are made once and kept for every ticket.
        If fCaneta IsNot Nothing Then Exit Sub
        fCaneta = New Pen(Brushes.Black)
        fFonteArial8 = New Font("Arial", 8)
        fFonteArialBold6 = New Font("Arial", 6, FontStyle.Bold)
        fFonteArialBold7 = New Font("Arial", 7, FontStyle.Bold)
        fFonteArialBold8 = New Font("Arial", 8, FontStyle.Bold)
        fFonteArialBold10 = New Font("Arial", 10, FontStyle.Bold)
        fFonteCourierNewBold7 = New Font("Courier New", 7, FontStyle.Bold)
        fFonteCourierNewBold8 = New Font("Courier New", 8, FontStyle.Bold)
        fFonteCourierNewBold10 = New Font("Courier New", 10, FontStyle.Bold)
        fFonteCourierNewBold12 = New Font("Courier New", 12, FontStyle.Bold)
        fFonteCourierNewBold14 = New Font("Courier New", 14, FontStyle.Bold)

    End Sub

    ''' <summary>
    ''' PrintPage handler. It paints queued entries from posLinha onward. When PintaLinha reports an
    ''' overflow it has already set HasMorePages, so returning ends this page and the next event
    ''' resumes at the same entry. Once the queue is exhausted, HasMorePages keeps its False
    ''' default, which ends the document. Reset then rewinds to entry 0 and page 1, so a second run
    ''' over the same queue, such as printing from the preview, repaints everything.
    ''' </summary>
    Private Sub RptImpressao(sender As Object, Relatorio As PrintPageEventArgs)

        Do While fPilha.Pilha.Count <> fPilha.posLinha

            If fPilha.PintaLinha(Relatorio) = False Then Exit Sub

        Loop

        fPilha.Reset()

    End Sub

    Public Function ImprimirTexto(byVisualizar As Boolean,
                                  byFilial As Long,
                                  byComanda As Long,
                                  byPeso As Decimal,
                                  byValor As Decimal,
                                  byProdutosComandaNome As String(),
                                  byProdutoNome As String,
                                  byDeuLivre As Boolean,
                                  byPrecoKg As Decimal)

        ' Created up front so it can be disposed on both the preview and the print paths. It goes
        ' unused when printing directly.
        Dim byVisualiza As New PrintPreviewDialog
        ' False means the printer could not be loaded. True is set only after printing or
        ' previewing returns.
        ImprimirTexto = False

        Dim byDoc As New PrintDocument

        Try

            ' On failure the user is told, and nothing is laid out or queued.
            byDoc.PrinterSettings.PrinterName = glImpressora_Local_USB
            ' Setting an unknown name does not raise; the settings only turn invalid.
            If Not byDoc.PrinterSettings.IsValid Then Throw New InvalidPrinterException(byDoc.PrinterSettings)

        Catch byException As Exception

            MsgBox("Não foi possível carregar impressora [" & glImpressora_Local_USB & "]. Reconfigure no painel de controle do windows e depois carregue novamente no sistema.")
            Exit Function

        End Try

        ' The handler is attached before layout, but no PrintPage event fires until Print or the
        ' preview dialog runs, so fPilha is complete by then.
        AddHandler byDoc.PrintPage, AddressOf RptImpressao

        fPilha = New PilhaADD
        fPilha.Clear()

        ' Layout uses the default paper width, which PaperSize reports in hundredths of an inch
        ' and ProcessarTexto caps at 285. The weight is passed as a string with three decimal
        ' places and is compared as a number there.
        ProcessarTexto(byDoc.DefaultPageSettings.PaperSize.Width,
                       byFilial,
                       byComanda,
                       Format(byPeso, "0.000"),
                       byValor,
                       byProdutosComandaNome,
                       byProdutoNome,
                       byDeuLivre,
                       byPrecoKg)

        ' Pages are cut 50 units before the paper height. It is set after layout because
        ' PintaLinha reads it only during printing. A tall ticket therefore splits across several
        ' pages.
        fPilha.maxHeight = byDoc.DefaultPageSettings.PaperSize.Height - 50

        ' StandardPrintController prints without the status dialog that PrintDocument shows by
        ' default.
        byDoc.PrintController = New StandardPrintController


        byDoc.DocumentName = "Comanda"

        ' When a debugger with logging enabled is attached, the preview is skipped and the ticket
        ' goes straight to the printer.
        If (System.Diagnostics.Debugger.IsLogging()) Then
            byVisualizar = False
        End If

        If byVisualizar = True Then
            With byVisualiza
                .StartPosition = FormStartPosition.CenterScreen
                .FormBorderStyle = FormBorderStyle.FixedDialog
                .Document = byDoc
                .WindowState = FormWindowState.Maximized
                .PrintPreviewControl.Zoom = 1
                .Text = "Comanda"
                ' The modal preview runs the PrintPage handler itself. Closing it returns here
                ' without printing unless the user prints from the dialog.
                .ShowDialog()
            End With
        Else
            byDoc.Print()
        End If
        byVisualiza.Dispose()
        byDoc.Dispose()

        ImprimirTexto = True

    End Function

    ''' <summary>
    ''' Builds the whole ticket into fPilha from top to bottom, with byPosicaoY as the running
    ''' document Y; each block adds its own height before the next one is queued. Nothing is painted
    ''' here, so the order of the queue calls is the order of painting.
    ''' </summary>
    Public Sub ProcessarTexto(byWidth As Integer,
                              byFilial As Long,
                              byComanda As Long,
                              byPeso As String,
                              byValor As String,
                              byProdutosComandaNome As String(),
                              byProdutoNome As String,
                              byDeuLivre As Boolean,
                              byPrecoKg As Decimal)

        Dim byPosicaoY As Single = 0

        Dim byWidthImpressao As Integer = byWidth

        ' Called before every layout; the fonts are made on the first. The left format keeps its
        ' default Near alignment.
        CarregaVariaveis()

        ' Caps the usable width at 285 units, about 2.85 inches, so wider paper still gets a
        ' narrow ticket starting at the left edge.
        If byWidthImpressao > 285 Then
            byWidthImpressao = 285
        End If

        ' Reads the branch row for byFilial, though only Logo is used below. An unknown branch
        ' gives EOF, and the ticket simply has no logo.
        Dim byQuery As New Recordset
        OpenService(byQuery, "SELECT Logo, RazaoSocial,Documento, IE, Endereco, NumeroEndereco, Bairro, Cidade, UF FROM crp0001.dbo.Filial WHERE Codigo = " & byFilial,
                    "Filial",
                    "CRP0001",
                    False,
                    True,
                    0)

        If byQuery.EOF = False Then

            If glCommander.ValNull(byQuery.Fields("Logo"), "") <> "" Then

                Dim byData() As Byte

                ' A configured logo file path takes precedence over the stored Logo field. The
                ' field's text is turned into bytes with Encoding.Default.
                If glCaminhoLogo <> "" Then
                    byData = File.ReadAllBytes(glCaminhoLogo)
                Else
                    byData = Encoding.Default.GetBytes(byQuery.Fields("logo"))
                End If

                Dim byStream As Stream = New MemoryStream(byData)
                Dim byImage As Image = Image.FromStream(byStream)

                ' Centered horizontally: with width 285 and a 185-wide logo, X = (285 - 185) / 2 =
                ' 50. The next block starts 5 units below the image.
                fPilha.DrawImage(Image.FromStream(byStream),
                            (byWidthImpressao - byImage.Width) / 2,
                            byPosicaoY,
                            byImage.Width,
                            byImage.Height)

                byPosicaoY += byImage.Height + 5

            End If

        End If

        ' The center format makes X the midpoint of the text, not its left edge.
        fPilha.DrawString("COMANDA Nº " & byComanda, fFonteArialBold10, Brushes.Black, byWidthImpressao / 2, byPosicaoY, fAlinhamentoCentro)

        byPosicaoY += fEspacamentoEntreLinhas12

        ' The barcode is encoded from the ticket number, sized to the width minus 50 and 50 units
        ' tall.
        Dim byEncoder As New MessagingToolkit.Barcode.BarcodeEncoder
        With byEncoder
            .CharacterSet = "UTF-8"
            .ErrorCorrectionLevel = MessagingToolkit.Barcode.QRCode.Decoder.ErrorCorrectionLevel.M
            .ForeColor = Color.Black
            .BackColor = Color.White
            .QuietZone = 4
            .Width = byWidthImpressao - 50
            .Height = 50
        End With


        Dim byBitmap As Bitmap = byEncoder.Encode(CType(33, MessagingToolkit.Barcode.BarcodeFormat), byComanda)

        ' Centers the bitmap when it is narrower than the ticket width; otherwise it is pinned to
        ' X 0.
        If byBitmap.Width < byWidthImpressao Then
            fPilha.DrawImage(byBitmap,
                             (byWidthImpressao - byBitmap.Width) / 2,
                             byPosicaoY,
                             byBitmap.Width,
                             byBitmap.Height)
        Else
            fPilha.DrawImage(byBitmap,
                             0,
                             byPosicaoY,
                             byBitmap.Width,
                             byBitmap.Height)
        End If

        ' No gap is added, so the top rule of the first product box touches the bottom edge of the
        ' barcode.
        byPosicaoY += byBitmap.Height

        ' Chooses the main product text. Only a free item over 1 kg prints just its name and
        ' value. In every other case a second line shows the weight and the price per kg, with "
        ' (LIVRE)" appended when byDeuLivre is set; for example, 0.850 kg at 39.90 gives the name
        ' and then " (0.850Kg) x 39.90".
        If CDbl(byPeso) > 1 And byDeuLivre = True Then

            ImprimeProduto(byPosicaoY, byWidthImpressao, byProdutoNome, byValor)

        Else

            Dim byTextoLivre As String
            byTextoLivre = " (LIVRE)"

            If byDeuLivre = False Then
                byTextoLivre = ""
            End If

            ImprimeProduto(byPosicaoY, byWidthImpressao, byProdutoNome & vbCrLf & " (" & byPeso & "Kg) x " & Format(byPrecoKg, "###,##0.00") & byTextoLivre, byValor)


        End If

        ' Each other item on the order gets its own box with value 0, which makes ImprimeProduto
        ' draw the extra column grid. Blank names are skipped, and a Nothing array skips the whole
        ' section.
        If Not IsNothing(byProdutosComandaNome) Then

            For byLoop As Integer = 0 To UBound(byProdutosComandaNome)
                If Trim(byProdutosComandaNome(byLoop)) <> "" Then
                    ImprimeProduto(byPosicaoY, byWidthImpressao, byProdutosComandaNome(byLoop), 0)
                End If
            Next

        End If

        ' Small gap below the last box. The footer text and the date and time share one Y, aligned
        ' left and right across the width.
        byPosicaoY += 3


        fPilha.DrawString("Sistemas Exemplo Ltda", fFonteArialBold7, Brushes.Black, 0, byPosicaoY, fAlinhamentoEsquerda)
        fPilha.DrawString(Today & " " & TimeOfDay, fFonteArialBold7, Brushes.Black, byWidthImpressao, byPosicaoY, fAlinhamentoDireita)

    End Sub


    ''' <summary>
    ''' Word-wraps byTexto to at most byQtdeCaracteresLinha characters per line and queues one
    ''' string per line, advancing byPosicaoY by byEspacamentoEntreLinhas each time. Callers pass a
    ''' Single to this Integer ByRef parameter, so the value is converted on entry and written back
    ''' on return.
    ''' </summary>
    Private Sub QuebraLinha(byTexto As String,
                            byQtdeCaracteresLinha As Integer,
                            byPosicaoX As Integer,
                            ByRef byPosicaoY As Integer,
                            byAlinhamento As StringFormat,
                            byFont As Font,
                            byEspacamentoEntreLinhas As Integer)

        Dim byQuebra As String()
        Dim byQuebraLinha As String()
        Dim byTextoNaMemoria As String = ""
        Dim byTextoLinha As String
        Dim byAjustaLinha As Long

        ' Normalizes breaks: CRLF first becomes LF, then every LF becomes CRLF, so a bare LF and a
        ' CRLF each end up as one break. " ** " is also treated as a break.
        byTexto = Replace(byTexto, vbCrLf, vbLf)
        byTexto = Replace(byTexto, vbLf, vbCrLf)
        byTexto = Replace(byTexto, " ** ", vbCrLf)

        byQuebra = Split(byTexto, vbCrLf)

        For byLoop As Integer = 0 To UBound(byQuebra)

            ' Len counts characters, not measured width, which suits the fixed-pitch Courier New
            ' fonts that callers pass.
            If Len(byQuebra(byLoop)) <= byQtdeCaracteresLinha Then

                fPilha.DrawString(byQuebra(byLoop), byFont, Brushes.Black, byPosicaoX, byPosicaoY, byAlinhamento)
                byPosicaoY += byEspacamentoEntreLinhas

            Else

                byTextoNaMemoria = ""
                byQuebraLinha = Split(byQuebra(byLoop), " ")

                For byLoopLinha As Integer = 0 To UBound(byQuebraLinha)

                    ' And binds tighter than Or: a word is taken when the buffer is empty and the
                    ' word fits alone, or when buffer, space and word still fit. The first case is
                    ' needed because, for an empty buffer, the second test counts an extra space
                    ' and would reject a word of exactly the limit.
                    If byTextoNaMemoria = "" And Len(byQuebraLinha(byLoopLinha)) <= byQtdeCaracteresLinha Or Len(byTextoNaMemoria & " " & byQuebraLinha(byLoopLinha)) <= byQtdeCaracteresLinha Then

                        If byTextoNaMemoria <> "" Then byTextoNaMemoria &= " "
                        byTextoNaMemoria &= byQuebraLinha(byLoopLinha)

                    Else

                        ' A single word longer than a line is cut into full-width chunks. For
                        ' example, a 30-character word at limit 26 queues characters 1 to 26 and
                        ' keeps the last 4 in the buffer for the words that follow.
                        If byTextoNaMemoria = "" Then

                            byAjustaLinha = 1

                            Do While True

                                byTextoLinha = Mid(byQuebraLinha(byLoopLinha), byAjustaLinha, Len(byQuebraLinha(byLoopLinha)))

                                If Len(byTextoLinha) > byQtdeCaracteresLinha Then

                                    fPilha.DrawString(Mid(byQuebraLinha(byLoopLinha), byAjustaLinha, byQtdeCaracteresLinha), byFont, Brushes.Black, byPosicaoX, byPosicaoY, byAlinhamento)
                                    byPosicaoY += byEspacamentoEntreLinhas
                                    byAjustaLinha += byQtdeCaracteresLinha

                                Else

                                    byTextoNaMemoria = Mid(byQuebraLinha(byLoopLinha), byAjustaLinha, Len(byQuebraLinha(byLoopLinha)))
                                    Exit Do

                                End If

                            Loop

                        Else

                            fPilha.DrawString(byTextoNaMemoria, byFont, Brushes.Black, byPosicaoX, byPosicaoY, byAlinhamento)
                            byPosicaoY += byEspacamentoEntreLinhas
                            byTextoNaMemoria = ""
                            ' Flushes the full buffer and steps the counter back, so Next revisits
                            ' the same word against an empty buffer.
                            byLoopLinha -= 1

                        End If

                    End If

                Next

                ' Queues the last partial line of this segment before moving to the next break.
                If byTextoNaMemoria <> "" Then
                    fPilha.DrawString(byTextoNaMemoria, byFont, Brushes.Black, byPosicaoX, byPosicaoY, byAlinhamento)
                    byPosicaoY += byEspacamentoEntreLinhas
                    byTextoNaMemoria = ""
                End If

            End If

        Next

        If byTextoNaMemoria <> "" Then
            fPilha.DrawString(byTextoNaMemoria, byFont, Brushes.Black, byPosicaoX, byPosicaoY, byAlinhamento)
            byPosicaoY += byEspacamentoEntreLinhas
        End If

    End Sub

    ''' <summary>
    ''' Queues one boxed row: top rule, wrapped text, bottom rule and vertical rules, leaving
    ''' byPosicaoY past the box. A positive byValor prints the value right-aligned at the first text
    ''' line and wraps the text at 26 characters. A zero value takes the font and wrap width from
    ''' glFonteSizeImpressaoComandaBalanca and adds a grid of columns at the right.
    ''' </summary>
    Private Sub ImprimeProduto(ByRef byPosicaoY As Single, byWidth As Integer, byTexto As String, byValor As Decimal)

        Dim byCaracteresMaximo As Single = 15
        ' The top Y is kept so the vertical rules can span from the top rule to the bottom rule
        ' once the text height is known.
        Dim byLinhaTracoInicial As Single = byPosicaoY

        fPilha.DrawLine(fCaneta, 0, byPosicaoY, byWidth, byPosicaoY)

        byPosicaoY = byPosicaoY + 2

        If byValor > 0 Then

            fPilha.DrawString(Format(byValor, "0.00"), fFonteCourierNewBold8, Brushes.Black, byWidth, byPosicaoY, fAlinhamentoDireita)
            QuebraLinha(byTexto, 26, 0, byPosicaoY, fAlinhamentoEsquerda, fFonteCourierNewBold8, fEspacamentoEntreLinhas10)

        Else

            ' Each supported size pairs a Courier New font with a wrap width and a line step: 8
            ' with 26 and 10, 10 with 20 and 15, 12 with 17 and 18, 14 with 14 and 20. Any other
            ' setting queues no text, leaving a box only 4 units tall.
            If glFonteSizeImpressaoComandaBalanca = 8 Then
                QuebraLinha(byTexto, 26, 0, byPosicaoY, fAlinhamentoEsquerda, fFonteCourierNewBold8, fEspacamentoEntreLinhas10)

            ElseIf glFonteSizeImpressaoComandaBalanca = 10 Then
                QuebraLinha(byTexto, 20, 0, byPosicaoY, fAlinhamentoEsquerda, fFonteCourierNewBold10, fEspacamentoEntreLinhas15)

            ElseIf glFonteSizeImpressaoComandaBalanca = 12 Then
                QuebraLinha(byTexto, 17, 0, byPosicaoY, fAlinhamentoEsquerda, fFonteCourierNewBold12, fEspacamentoEntreLinhas18)

            ElseIf glFonteSizeImpressaoComandaBalanca = 14 Then
                QuebraLinha(byTexto, 14, 0, byPosicaoY, fAlinhamentoEsquerda, fFonteCourierNewBold14, fEspacamentoEntreLinhas20)

            End If

        End If

        byPosicaoY = byPosicaoY + 2

        Dim byLinhaTracoFinal As Single = byPosicaoY

        fPilha.DrawLine(fCaneta, 0, byPosicaoY, byWidth, byPosicaoY)

        fPilha.DrawLine(fCaneta, 0, byLinhaTracoInicial, 0, byLinhaTracoFinal)
        ' This divider sits 105 units (15 x 7) from the right edge; at width 285 it falls at X
        ' 180.
        fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 7), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 7), byLinhaTracoFinal)

        ' Rows without a value get six more dividers, one every 15 units, splitting the right part
        ' into columns; at width 285 they fall at 195, 210, 225, 240, 255 and 270.
        If byValor = 0 Then
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 6), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 6), byLinhaTracoFinal)
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 5), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 5), byLinhaTracoFinal)
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 4), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 4), byLinhaTracoFinal)
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 3), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 3), byLinhaTracoFinal)
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 2), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 2), byLinhaTracoFinal)
            fPilha.DrawLine(fCaneta, byWidth - (byCaracteresMaximo * 1), byLinhaTracoInicial, byWidth - (byCaracteresMaximo * 1), byLinhaTracoFinal)
        End If

        ' The right edge is drawn half a unit inside byWidth so the one-unit pen stays within the
        ' ticket width.
        fPilha.DrawLine(fCaneta, byWidth - 0.5, byLinhaTracoInicial, byWidth - 0.5, byLinhaTracoFinal)

    End Sub

End Module

''' <summary>
''' One queued drawing command. PintaLinha draws whichever of Image, Text and Pen are set, and each
''' Draw method of PilhaADD fills just one kind. Y is the document position used for paging.
''' </summary>
Public Class Pilha
    Private _y2 As Single

    Public Property Image() As Image
    Public Property X As Single
    Public Property Y As Single
    Public Property X1 As Single
    Public Property Y1 As Single
    Public Property X2 As Single

    ''' <summary>
    ''' Setting Y2 also sets Y, so a queued line is paged by its end point even though DrawLine
    ''' never sets Y itself.
    ''' </summary>
    Public Property Y2 As Single
        Get
            Return _y2
        End Get
        Set(value As Single)
            _y2 = value
            _Y = value
        End Set
    End Property

    Public Property Width() As Integer
    Public Property Height() As Integer
    Public Property Text() As String
    Public Property Font() As Font
    Public Property Brush() As Brush
    Public Property Format() As StringFormat
    Public Property Pen() As Pen

End Class

''' <summary>
''' Ordered queue of drawing commands plus the replay state kept across PrintPage events.
''' </summary>
Class PilhaADD
    Public Pilha As List(Of Pilha)
    ''' <summary>
    ''' Index of the next entry to paint, advanced only after that entry is drawn.
    ''' </summary>
    Public posLinha As Long
    ''' <summary>
    ''' Usable page height. It stays zero until ImprimirTexto sets it after layout.
    ''' </summary>
    Public maxHeight As Single
    Public pagina As Single
    ''' <summary>
    ''' The document Y that maps to the top of the current page, subtracted from each entry's Y when
    ''' painting.
    ''' </summary>
    Public descontaPagina As Single

    Public Sub New()
        Pilha = New List(Of Pilha)
        posLinha = 0
        maxHeight = 0
        pagina = 0
        descontaPagina = 0
    End Sub

    ''' <summary>
    ''' Paints the entry at posLinha on the current page, or returns False when a new page must
    ''' start instead. Callers must check that posLinha is below the count first, because the
    ''' indexer throws past the end.
    ''' </summary>
    Public Function PintaLinha(Relatorio As PrintPageEventArgs) As Boolean

        Dim posHeight As Single = Pilha.Item(posLinha).Y - descontaPagina

        ' An entry fits only if its Height plus its page-relative Y stays within maxHeight. Text
        ' and line entries leave Height at 0, so only their Y is checked. On overflow the page ends
        ' and posLinha is not advanced, so the next PrintPage event retries the same entry.
        If Pilha.Item(posLinha).Height + posHeight > maxHeight Then
            ' Both adjustments below work out to the entry's own Y, so the entry that did not fit
            ' lands at the top of the next page. For example, with maxHeight 1000 and an entry at
            ' Y 1010, the offset first becomes 1000, then 1000 + (1010 - 1000) = 1010, giving a
            ' page Y of 0.
            pagina += 1
            Relatorio.HasMorePages = True
            descontaPagina = maxHeight * (pagina - 1)

            If Pilha.Item(posLinha).Y - descontaPagina < 0 Then
                descontaPagina = (maxHeight * (pagina - 1)) + (Pilha.Item(posLinha).Y - descontaPagina)
            End If

            If Pilha.Item(posLinha).Y - descontaPagina > 0 Then
                descontaPagina = (maxHeight * (pagina - 1)) + (Pilha.Item(posLinha).Y - descontaPagina)
            End If

            Return False
        End If

        'desenha imagem
        If Pilha.Item(posLinha).Image IsNot Nothing Then
            Relatorio.Graphics.DrawImage(Pilha.Item(posLinha).Image, Pilha.Item(posLinha).X, posHeight, Pilha.Item(posLinha).Width, Pilha.Item(posLinha).Height)
        End If

        'desenha texto
        If Pilha.Item(posLinha).Text <> "" Then
            Relatorio.Graphics.DrawString(Pilha.Item(posLinha).Text, Pilha.Item(posLinha).Font, Pilha.Item(posLinha).Brush, Pilha.Item(posLinha).X, posHeight, Pilha.Item(posLinha).Format)
        End If

        'desenha linha
        If Pilha.Item(posLinha).Pen IsNot Nothing Then
            ' Lines use Y1 and Y2 rather than posHeight, converting both end points with the same
            ' page offset.
            Relatorio.Graphics.DrawLine(Pilha.Item(posLinha).Pen, Pilha.Item(posLinha).X1, Pilha.Item(posLinha).Y1 - descontaPagina, Pilha.Item(posLinha).X2, Pilha.Item(posLinha).Y2 - descontaPagina)
        End If

        posLinha += 1

        Return True
    End Function

    ''' <summary>
    ''' Takes Integer coordinates, so fractional positions from callers are rounded on conversion;
    ''' for example, X 92.5 becomes 92.
    ''' </summary>
    Public Sub DrawImage(Image As Image, x As Integer, y As Integer, Width As Integer, Height As Integer)
        Pilha.Add(New Pilha With {.Image = Image, .X = x, .Y = y, .Width = Width, .Height = Height})
    End Sub

    Public Sub DrawString(s As String, font As Font, brush As Brush, x As Single, y As Single, format As StringFormat)
        Pilha.Add(New Pilha With {.Text = s, .Font = font, .Brush = brush, .X = x, .Y = y, .Format = format})
    End Sub

    Public Sub DrawLine(pen As Pen, x1 As Single, y1 As Single, x2 As Single, y2 As Single)
        Pilha.Add(New Pilha With {.Pen = pen, .X1 = x1, .Y1 = y1, .X2 = x2, .Y2 = y2})
    End Sub

    ''' <summary>
    ''' Empties the queue and starts at page 1 with no offset. ImprimirTexto calls it on a fresh
    ''' queue before layout.
    ''' </summary>
    Public Sub Clear()
        Pilha.Clear()
        posLinha = 0
        pagina = 1
        descontaPagina = 0
    End Sub

    ''' <summary>
    ''' Rewinds the replay only. The queued entries are kept, so the same ticket can be painted
    ''' again.
    ''' </summary>
    Public Sub Reset()
        posLinha = 0
        pagina = 1
        descontaPagina = 0
    End Sub

End Class
