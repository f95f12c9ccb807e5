' Builds a PDF report of table reservations for one environment and shift within a scheduling
' range, then opens it. Processar runs the query, opens the document and walks the rows, drawing a
' header and one table row per reservation before the totals line. All drawing goes through the
' shared cursor fields fY, fX and fCampoAltura, using absolute coordinates on the writer's direct
' content. Each Monta* method sets fCampoAltura, moves fY down and then draws, and page breaks
' redraw the header. Helpers at the end wrap the iTextSharp text, paragraph, table, line,
' rectangle and image calls.
Imports TouchTerminalVenda.DialogTypes
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.IO
Imports CentralCompumate.Net

Public Class RptReserva

    ''' <summary>
    ''' Stream of the temporary "&lt;name&gt;.tmp" file that the writer fills. It is closed before
    ''' the copy to the final name.
    ''' </summary>
    Private fs As FileStream
    ''' <summary>
    ''' Replaced in Processar with a zero-margin A4 document, because every element is placed at
    ''' absolute coordinates rather than by the document flow.
    ''' </summary>
    Private fPDF As New iTextSharp.text.Document
    Private fPDFWriter As PdfWriter
    ''' <summary>
    ''' Final path of the report without the ".tmp" suffix. It is kept in a field so the copy,
    ''' delete and open steps at the end of Processar share it.
    ''' </summary>
    Private fArquivo As String
    Private ReadOnly fXml As String
    ''' <summary>
    ''' Reset at the start of each QuebraLinha call. It counts only the lines flushed because the
    ''' next word did not fit, not the pieces of a split long word or the last remainder.
    ''' </summary>
    Public WrappedLineCount As Integer
    ''' <summary>
    ''' Vertical cursor in points, measured from the bottom edge as PDF coordinates are, so it
    ''' decreases as content moves down the page. It usually marks the bottom of the band being
    ''' drawn.
    ''' </summary>
    Private fY As Single
    Private fX As Single
    Private ReadOnly fControleOBS As Single
    ''' <summary>
    ''' Starting values for an A4 sheet in millimetres converted to points. Processar overwrites
    ''' both with PageSize.A4 (595 x 842 pt).
    ''' </summary>
    Private fAltura As Single = Utilities.MillimetersToPoints(297)
    Private fLargura As Single = Utilities.MillimetersToPoints(210)
    ''' <summary>
    ''' Left edge of the 190 mm content area, which is centred on the page: (595 - 538.58) / 2 is
    ''' about 28.2 pt.
    ''' </summary>
    Private fMargemEsquerda As Single
    Private fPaginas As Integer = 1
    Private fCampoComprimento As Single
    ''' <summary>
    ''' Height of the current band. Each Monta* method sets it before use, and Processar's final fit
    ''' check reads the value left by the last MontaDados call.
    ''' </summary>
    Private fCampoAltura As Single
    ''' <summary>
    ''' When true, the drawing helpers multiply coordinates and sizes by fPercMeiaFolha. With 0.5, a
    ''' point at (100, 200) is drawn at (50, 100).
    ''' </summary>
    Private ReadOnly fMeiaFolha As Boolean = False
    Private ReadOnly fPercMeiaFolha As Single = 0.5
    Private ReadOnly fXMeiaFolha As Single
    Private ReadOnly fBarra As System.Drawing.Image
    Private ReadOnly fLogo As System.Drawing.Image
    Private ReadOnly fImagem As System.Drawing.Image
    Private ReadOnly fCommander As New Commander
    Private ReadOnly fDb As New Connection

    ''' <summary>
    ''' Stores the caller's Commander in place of the instance created by the field initializer.
    ''' </summary>
    Public Sub New(byCommander As Commander)

        fCommander = byCommander

    End Sub

    ''' <summary>
    ''' Errors are swallowed so this can run after Processar has already closed the document and
    ''' stream, or when no stream was ever created.
    ''' </summary>
    Public Sub Dispose()

        Try
            fPDF.Close()
        Catch ex As Exception
        End Try

        Try
            If fs IsNot Nothing Then
                fs.Close()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Order matters here: query, exit early when empty, open the PDF, draw the header, draw each
    ''' row, check room for totals, draw totals, close, then publish the file. fY starts 10 mm below
    ''' the top edge, which on A4 is about 842 - 28.35 = 813.7 pt.
    ''' </summary>
    Public Sub Processar(byArquivo As String, byTitulo As String, bySubTitulo As String, byAmbiente As Integer, byTurno As Integer, byAgendamentoIni As String, byAgendamentoFim As String)

        Dim xRS As New Recordset
        Dim xPagina As Integer = 1

        fAltura = iTextSharp.text.PageSize.A4.Height
        fLargura = iTextSharp.text.PageSize.A4.Width
        fY = fAltura
        fMargemEsquerda = (fLargura - Utilities.MillimetersToPoints(190)) / 2

        fY = fAltura
        fX = fMargemEsquerda
        fPaginas = 1

        fY -= Utilities.MillimetersToPoints(10)
        fX = fMargemEsquerda
        fCampoComprimento = Utilities.MillimetersToPoints(190)
        fCampoAltura = Utilities.MillimetersToPoints(0)

        fY -= fCampoAltura

        'Nome do Arquivo
        fArquivo = byArquivo

        ' The CASE turns status codes 0 to 3 into the labels that MontaDados compares to pick a
        ' text colour. Single quotes in the two date strings are doubled so they stay inside their
        ' SQL literals, and Between includes both ends.
        glSQL1 = "select CA.Descricao as Ambiente, CR.QtdePessoas, CR.Cliente, CR.Mesa, CM.Capacidade, " &
                 "Case CR.Status When 0 then 'LIVRE' When 1 then 'RESERVADA' When 2 Then 'LIMPEZA' When 3 Then 'OCUPADA' End as Status, CR.Observacao "
        glSQL1 += "from ComandaReserva CR "
        glSQL1 += "Inner Join ComandaAmbiente CA on CA.Codigo = CR.Ambiente "
        glSQL1 += "Inner Join ComandaMesa CM on CM.Codigo = CR.Mesa "
        glSQL1 += "Where CR.Ambiente = " & byAmbiente & " and CR.Turno = " & byTurno & " and CR.Agendamento Between '" & Replace(byAgendamentoIni, "'", "''") & "' and '" & Replace(byAgendamentoFim, "'", "''") & "' "
        glSQL1 += "Order by Ambiente, Cliente, Mesa, Capacidade "

        Try
            ' A failure is logged with the SQL text and not rethrown, so execution continues to
            ' the EOF check below.
            xRS.OpenService(glSQL1, "ComandaReserva", "GERAL", False, True, 0)
        Catch ex As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL1 & ") erro (" & ex.Message & ")", True, "", "")

        End Try

        ' Returns before any file is created, so an empty range produces only the message and no
        ' PDF.
        If xRS.EOF Then
            ExibeMensagem("Nenhuma reserva!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If

        ' Closes a stream left from an earlier call on the same instance before a new one is
        ' created over the temporary file.
        If fs IsNot Nothing Then
            fs.Close()
        End If

        'Abre o arquivo em FileStream
        fs = New FileStream($"{fArquivo}.tmp", FileMode.Create)

        'Inicializa coisas do PDF
        fPDF = New iTextSharp.text.Document(New iTextSharp.text.Rectangle(fLargura, fAltura), 0, 0, 0, 0)

        'Inicializa o pdfwriter do arquivo para manipula-lo
        fPDFWriter = PdfWriter.GetInstance(fPDF, fs)

        ' The writer must be bound to the document and the document opened before DirectContent
        ' can be drawn on.
        fPDF.Open()

        fY = fAltura

        fY -= Utilities.MillimetersToPoints(10)


        ' Layout starts 10 mm below the top. The header is drawn first, and MontaDados then adds
        ' rows below it, breaking pages itself.
        fPDF.NewPage()

        MontaCabecalho(xPagina, byTitulo, bySubTitulo)

        Dim xQtdePessoas As Integer = 0
        Dim xQtdeCapacidade As Integer = 0

        Do While Not xRS.EOF

            ' Integer fields are passed to String parameters and converted implicitly. Page-break
            ' handling for each row happens inside MontaDados, which updates xPagina by reference.
            MontaDados(xRS.Fields("QtdePessoas"), xRS.Fields("Cliente"), xRS.Fields("Mesa"), xRS.Fields("Capacidade"), xRS.Fields("Status"), xRS.Fields("Observacao"), xPagina, byTitulo, bySubTitulo)

            xQtdePessoas += xRS.Fields("QtdePessoas")
            xQtdeCapacidade += xRS.Fields("Capacidade")

            xRS.MoveNext()

        Loop

        ' Same bottom limit as MontaDados: fAltura minus 267 mm is about 85 pt above the bottom
        ' edge. The totals band gets a fresh page with a header if it would reach that limit.
        If fY - fCampoAltura <= fAltura - Utilities.MillimetersToPoints(267) + fCampoAltura Then
            PreparaProximaPagina(True, xPagina, byTitulo, bySubTitulo)
        End If

        ' The row count of the recordset is passed as the table total, and the two sums from the
        ' loop give capacity and people.
        MontaTotais(xRS.RecordCount, xQtdeCapacidade, xQtdePessoas)

        ' The document must be closed before the stream so iText can write the trailer into the
        ' temporary file.
        fPDF.Close()
        fs.Close()

        'apaga arquivo se existir
        If File.Exists(fArquivo) Then
            ' An existing report is deleted first because File.Copy without the overwrite flag
            ' fails when the target exists.
            File.Delete(fArquivo)
        End If

        'Copia o arquivo temporario com o nome definitivo
        If File.Exists($"{fArquivo}.tmp") Then
            ' The final name appears only after the temporary file is complete, so an unfinished
            ' PDF never sits at that path.
            File.Copy($"{fArquivo}.tmp", fArquivo)
        End If

        If File.Exists($"{fArquivo}.tmp") Then
            File.Delete($"{fArquivo}.tmp")
        End If

        ' Hands the final path to Process.Start so the finished report is opened.
        Diagnostics.Process.Start(fArquivo)


    End Sub


    ''' <summary>
    ''' Each part reads fCampoAltura, so it is set before each call: 5 mm for the issue line, 10 mm
    ''' for the title band and 5 mm for the column header.
    ''' </summary>
    Public Sub MontaCabecalho(ByRef mPagina As Integer, ByRef byTitulo As String, ByRef bySubTitulo As String)

        fCampoAltura = Utilities.MillimetersToPoints(5)

        MontaEmitidoEmPagina(mPagina, fY)

        fCampoAltura = Utilities.MillimetersToPoints(10)
        MontaTituloReserva(byTitulo, bySubTitulo)

        fCampoAltura = Utilities.MillimetersToPoints(5)
        MontaCabecalhoDados()

    End Sub

    ''' <summary>
    ''' The fY test only matters when mPularPagina is false. Both callers in this class pass true,
    ''' so they always get a new page, with fY reset 10 mm below the top, the page number
    ''' incremented and the header redrawn.
    ''' </summary>
    Public Sub PreparaProximaPagina(ByVal mPularPagina As Boolean, ByRef mPagina As Integer, ByRef byTitulo As String, ByRef bySubTitulo As String)

        If fY - fCampoAltura <= 0 Or mPularPagina Then
            fPDF.NewPage()
            fY = fAltura

            fY -= Utilities.MillimetersToPoints(10)

            mPagina += 1

            MontaCabecalho(mPagina, byTitulo, bySubTitulo)


        End If

    End Sub

    ''' <summary>
    ''' The Single cursor is passed to an Integer parameter, so it is rounded to a whole point. The
    ''' page number is padded to at least three digits by "##000", so page 1 prints as "001".
    ''' Alignment 0 anchors the issue date at the left margin, and alignment 2 right-aligns the page
    ''' number at the margin plus 190 mm (about 566.8 pt).
    ''' </summary>
    Public Sub MontaEmitidoEmPagina(byPagina As Integer, byFY As Integer)
        'Apontar Pagina
        PDFTexto(fMargemEsquerda, byFY, Font.FontFamily.HELVETICA.ToString, 8, 0, 0, $"Emitido em {Date.Now.ToString("dd/MM/yyyy")} as {Date.Now.ToString("HH:mm")}")
        PDFTexto(fMargemEsquerda + Utilities.MillimetersToPoints(190), byFY, Font.FontFamily.HELVETICA.ToString, 8, 2, 0, $"Página: {byPagina.ToString("##000")}")
    End Sub

    ''' <summary>
    ''' The title is drawn bold (type 1) and centred (alignment 1) in a box one band tall. The
    ''' subtitle box is only half a band (5 mm) lower, so its line sits just under the title.
    ''' </summary>
    Public Sub MontaTituloReserva(byTitulo As String, bySubTitulo As String)

        fX = fMargemEsquerda
        fY -= fCampoAltura

        PDFParagrafo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, 0, Font.FontFamily.HELVETICA.ToString, 12, 1, 1, byTitulo, 0.8, False)

        If Not bySubTitulo.Equals("") Then
            fY -= fCampoAltura / 2

            PDFParagrafo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, 0, Font.FontFamily.HELVETICA.ToString, 12, 1, 1, bySubTitulo, 0.8, False)

        End If


    End Sub

    ''' <summary>
    ''' Draws the column header band: a light-gray fill and an outline over the 5 mm band, then the
    ''' six bold captions drawn without cell borders (border 0).
    ''' </summary>
    Public Sub MontaCabecalhoDados()

        fCampoAltura = Utilities.MillimetersToPoints(5)

        fY -= fCampoAltura

        PDFRetanguloFundo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, BaseColor.LIGHT_GRAY)

        PDFRetangulo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura)

        Dim xCells As New List(Of PdfPCell)
        ' The six widths add up to 190 mm, the full content width: 18 + 60 + 60 + 15 + 12 + 25.
        Dim xColumnsWidth(5) As Double
        Dim xPdfPCell As PdfPCell

        'Pessoas
        xPdfPCell = CriaPDFCelula("PESSOAS", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(0) = Utilities.MillimetersToPoints(18)

        'Cliente
        xPdfPCell = CriaPDFCelula("CLIENTE", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(1) = Utilities.MillimetersToPoints(60)

        'Observação
        xPdfPCell = CriaPDFCelula("OBSERVAÇÃO", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(2) = Utilities.MillimetersToPoints(60)

        'Mesa
        xPdfPCell = CriaPDFCelula("MESA", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(3) = Utilities.MillimetersToPoints(15)

        'Capacidade
        xPdfPCell = CriaPDFCelula("CAP.", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(4) = Utilities.MillimetersToPoints(12)

        'Status
        xPdfPCell = CriaPDFCelula("STATUS", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0, "")
        xCells.Add(xPdfPCell)
        xPdfPCell.HorizontalAlignment = Element.ALIGN_CENTER
        xColumnsWidth(5) = Utilities.MillimetersToPoints(25)

        ' The table top is placed one point above the band top (fY + band height + 1), because
        ' WriteSelectedRows takes the top-left corner and draws downward.
        Dim xAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, xCells, xColumnsWidth, False)
        Dim xLinhas As Integer = Math.Ceiling(xAltura / fCampoAltura)

    End Sub

    ''' <summary>
    ''' Adds one reservation row. It first measures the row without drawing it, breaks the page if
    ''' the row would pass the bottom limit, then draws it and moves fY down by any extra bands the
    ''' wrapped text used.
    ''' </summary>
    Public Sub MontaDados(byQtdePessoas As Integer, byCliente As String, byMesa As Integer, byCapacidadeMesa As Integer, byStatus As String, byObservacao As String, ByRef mPagina As Integer, ByRef byTitulo As String, ByRef bySubTitulo As String)

        fCampoAltura = Utilities.MillimetersToPoints(5)

        ' Reserves the band for this row before measuring. If a page break follows, this step is
        ' repeated on the new page.
        fY -= fCampoAltura

        Dim xCells As New List(Of PdfPCell)
        Dim xColumnsWidth(5) As Double
        Dim xPdfPCell As PdfPCell
        Dim xCor As String

        'Pessoas
        xPdfPCell = CriaPDFCelula(byQtdePessoas, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(0) = Utilities.MillimetersToPoints(18)

        'Cliente
        xPdfPCell = CriaPDFCelula(byCliente, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(1) = Utilities.MillimetersToPoints(60)

        'Observação
        xPdfPCell = CriaPDFCelula(byObservacao, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(2) = Utilities.MillimetersToPoints(60)

        'Mesa
        xPdfPCell = CriaPDFCelula(byMesa, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(3) = Utilities.MillimetersToPoints(15)

        'Capacidade
        xPdfPCell = CriaPDFCelula(byCapacidadeMesa, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 1, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(4) = Utilities.MillimetersToPoints(12)

        'Status
        If byStatus.Equals("LIVRE") Then
            xCor = "GREEN"
        Else

            If byStatus.Equals("RESERVADA") Then
                xCor = "RED"
            Else

                If byStatus.Equals("LIMPEZA") Then
                    xCor = "YELLOW"
                Else

                    If byStatus.Equals("OCUPADA") Then
                        xCor = "BLUE"
                    Else
                        xCor = "BLACK"
                    End If

                End If

            End If

        End If

        xPdfPCell = CriaPDFCelula(byStatus, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0, 1, 0, xCor)
        xCells.Add(xPdfPCell)
        xPdfPCell.HorizontalAlignment = Element.ALIGN_CENTER
        xColumnsWidth(5) = Utilities.MillimetersToPoints(25)

        ' Passing true only builds the table to get its height, so the fit test can include rows
        ' whose text wraps.
        Dim xAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, xCells, xColumnsWidth, True)

        ' The bottom limit is about 85 pt above the page edge plus the measured row height. A row
        ' that would cross it moves to a new page after the header is redrawn there.
        If fY - fCampoAltura <= fAltura - Utilities.MillimetersToPoints(267) + xAltura Then

            PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

            fCampoAltura = Utilities.MillimetersToPoints(5)

            ' PreparaProximaPagina leaves fY at the bottom of the new column header, so the row
            ' needs its own band below it.
            fY -= fCampoAltura

        End If

        xAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, xCells, xColumnsWidth, False)

        ' A row taller than one band pushes the cursor down the extra bands. For example, 30 pt /
        ' 14.17 pt gives ceil(2.12) = 3, so fY drops two more bands and the next row starts below
        ' this one.
        Dim xLinhas As Integer = Math.Ceiling(xAltura / fCampoAltura)
        If xLinhas > 1 Then
            fY -= (fCampoAltura * (xLinhas - 1))
        End If

    End Sub

    ''' <summary>
    ''' Draws one outlined band with label/value pairs. Style 3 makes the labels bold italic and
    ''' style 1 makes the values bold. These widths also add up to 190 mm.
    ''' </summary>
    Public Sub MontaTotais(byMesas As Integer, byCapacidade As Integer, byPessoas As Integer)

        fCampoAltura = Utilities.MillimetersToPoints(5)

        fY -= fCampoAltura

        PDFRetangulo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura)

        Dim xCells As New List(Of PdfPCell)
        Dim xColumnsWidth(5) As Double
        Dim xPdfPCell As PdfPCell

        'Total Mesas:
        xPdfPCell = CriaPDFCelula("Total Mesas: ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 3, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(0) = Utilities.MillimetersToPoints(20)

        'valor
        xPdfPCell = CriaPDFCelula(byMesas, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(1) = Utilities.MillimetersToPoints(40)

        'Total Capacidade:
        xPdfPCell = CriaPDFCelula("Total Capacidade: ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 3, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(2) = Utilities.MillimetersToPoints(28)

        'valor
        xPdfPCell = CriaPDFCelula(byCapacidade, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(3) = Utilities.MillimetersToPoints(42)

        'Total Pessoas:
        xPdfPCell = CriaPDFCelula("Total Pessoas: ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 3, 0, 0, "")
        xCells.Add(xPdfPCell)
        xColumnsWidth(4) = Utilities.MillimetersToPoints(23)

        'valor
        xPdfPCell = CriaPDFCelula(byPessoas, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0, "")
        xCells.Add(xPdfPCell)
        xPdfPCell.HorizontalAlignment = Element.ALIGN_LEFT
        xColumnsWidth(5) = Utilities.MillimetersToPoints(37)

        Dim xAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, xCells, xColumnsWidth, False)
        Dim xLinhas As Integer = Math.Ceiling(xAltura / fCampoAltura)
    End Sub

#Region "Funções de Apoio"


    ''' <summary>
    ''' Builds a one-row table across the full content width and either draws it at (x, y) as its
    ''' top-left corner or only measures it. It returns the table's total height in points in both
    ''' cases.
    ''' </summary>
    Public Function PDFTabelaLinha(x As Double, y As Double, pdfPCells As List(Of PdfPCell), byColumnsWidth As Double(), Optional bySimularAltura As Boolean = False) As Double

        Dim xContentByte As PdfContentByte = fPDFWriter.DirectContent

        Dim xTamHorizontal As Single = fLargura - (fMargemEsquerda * 2)

        Dim xTable As New PdfPTable(byColumnsWidth.Length) With {
            .TotalWidth = xTamHorizontal,
            .LockedWidth = True,
            .HorizontalAlignment = Element.ALIGN_LEFT
        }

        ' SetWidths takes relative weights, so each point width is rounded by CInt. The locked
        ' total width then scales them back: 18 mm = 51.02 pt becomes 51, and 25 mm = 70.87 pt
        ' becomes 71.
        Dim xLarguras(byColumnsWidth.Length - 1) As Integer

        For i As Integer = 0 To byColumnsWidth.Length - 1
            xLarguras(i) = CInt(byColumnsWidth(i))
        Next

        xTable.SetWidths(xLarguras)

        ' Each caller passes exactly six cells, one per width, so all of them fit in the single
        ' row.
        For Each pdfPCell As PdfPCell In pdfPCells
            xTable.AddCell(pdfPCell)
        Next

        If Not bySimularAltura Then
            xTable.WriteSelectedRows(0, -1, CSng(x), CSng(y), xContentByte)
        End If

        Return xTable.TotalHeight

    End Function

    ''' <summary>
    ''' byStyle uses iTextSharp font style flags (0 normal, 1 bold, 3 bold italic). byBorda uses
    ''' rectangle border flags, where 0 is no border and the default 15 is all four sides.
    ''' </summary>
    Public Function CriaPDFCelula(byText As String, byFontFamily As Font.FontFamily, byFontSize As Double, byBorderColor As BaseColor, Optional byStyle As Integer = Font.NORMAL _
    , Optional byAlinhamento As Integer = Element.ALIGN_CENTER, Optional byBorda As Integer = 15, Optional byForeColor As String = "") As PdfPCell

        Dim xPdfPCell As PdfPCell
        Dim xForeColor As BaseColor = BaseColor.BLACK

        ' An empty or unrecognised colour name leaves the text black. The match ignores case, and
        ' YELLOW uses a custom HTML colour instead of BaseColor.YELLOW.
        If Not byForeColor.Equals("") Then
            If byForeColor.ToUpper.Equals("RED") Then
                xForeColor = BaseColor.RED
            Else

                If byForeColor.ToUpper.Equals("GREEN") Then
                    xForeColor = BaseColor.GREEN
                Else

                    If byForeColor.ToUpper.Equals("BLUE") Then
                        xForeColor = BaseColor.BLUE
                    Else

                        If byForeColor.ToUpper.Equals("YELLOW") Then
                            xForeColor = New BaseColor(System.Drawing.ColorTranslator.FromHtml("#ffde00"))
                        Else
                            xForeColor = BaseColor.BLACK
                        End If

                    End If

                End If

            End If
        End If

        Dim xPhrase As New Phrase(byText, New Font(byFontFamily, CSng(byFontSize), byStyle, xForeColor))

        xPdfPCell = New PdfPCell(xPhrase) With {
            .HorizontalAlignment = byAlinhamento,
            .Border = byBorda,
            .BorderColor = byBorderColor
            }

        Return xPdfPCell

    End Function

    ''' <summary>
    ''' Draws one line of text at an absolute point. byAlinhamento decides whether x is the left
    ''' end, centre or right end of the text (0, 1 or 2).
    ''' </summary>
    Public Sub PDFTexto(x As Single, y As Single, byFonte As String, byTamanho As Single, byAlinhamento As Integer, byTipo As Integer, byTexto As String, Optional byRotation As Single = 0F, Optional byForeColor As BaseColor = Nothing)

        'Inicializa conteudo direto na pagina do PDF
        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
            byTamanho *= fPercMeiaFolha
        End If

        cb.BeginText()

        'Fonte do Texto
        Dim xFont As Font
        ' The enum name "TIMES_ROMAN" is not a FontFactory font name, so it is mapped to
        ' "Times-Roman". The size of 60 does not matter because only BaseFont is used and the real
        ' size comes from SetFontAndSize.
        If byFonte = "TIMES_ROMAN" Then
            xFont = FontFactory.GetFont("Times-Roman", 60, byTipo)
        Else
            xFont = FontFactory.GetFont(byFonte, 60, byTipo)
        End If

        cb.SetFontAndSize(xFont.BaseFont, byTamanho)
        If byForeColor Is Nothing Then
            cb.SetColorFill(BaseColor.BLACK)
        Else
            cb.SetColorFill(byForeColor)
        End If

        'Pega as propriedades da caixa de texto e desenha no PDF
        cb.ShowTextAligned(byAlinhamento, byTexto, x, y, byRotation)
        cb.EndText()

    End Sub

    ''' <summary>
    ''' Lays text into the box (x, y) to (x + w, y + h) with ColumnText. Alignment is set on both
    ''' the column and the paragraph because text mode (AddText) reads the column's value and
    ''' composite mode (AddElement) reads the paragraph's. With leading 0 and a multiplier, the line
    ''' height is the multiplier times the font size: 0.8 x 12 = 9.6 pt.
    ''' </summary>
    Public Sub PDFParagrafo(x As Single, y As Single, w As Single, h As Single, byIndentar As Single, byFonte As String, byTamanho As Single, byAlinhamento As Integer, byTipo As Integer, byTexto As String, Optional byEspacoEntreLinhas As Single = 0.8F, Optional byMultiline As Boolean = False)

        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
            w *= fPercMeiaFolha
            h *= fPercMeiaFolha
        End If

        Dim ctBreakText = New ColumnText(cb)
        ctBreakText.SetSimpleColumn(x, y, x + w, y + h)
        ctBreakText.Alignment = byAlinhamento

        Dim xFont As Font

        xFont = FontFactory.GetFont(byFonte, byTamanho, byTipo)

        Dim xTexto As Paragraph = New Paragraph(byTexto, xFont) With {
            .Alignment = byAlinhamento,
            .Leading = 0F,
            .MultipliedLeading = byEspacoEntreLinhas,
            .SpacingAfter = 0F,
            .SpacingBefore = 0F
        }

        ctBreakText.SetIndent(byIndentar, True)

        If byMultiline Then
            'Para um paragrafo com quebra de linha automática
            ctBreakText.AddElement(xTexto)
        Else
            'Para um paragrafo de uma linha só.
            ctBreakText.AddText(xTexto)
        End If

        ' Writes whatever fits inside the box. Text that does not fit is not drawn by this call.
        ctBreakText.Go()

    End Sub

    ''' <summary>
    ''' ScaleToFit keeps the aspect ratio, and the leftover space is then split evenly. For example,
    ''' a 100 x 50 box holding an image scaled to 50 x 50 moves x right by 25. Centring is done
    ''' before the half-sheet scaling.
    ''' </summary>
    Public Sub PDFImagem(x As Single, y As Single, byImagem As System.Drawing.Image, byHeight As Single, byWidht As Single)


        'Inicializa conteudo direto na pagina do PDF
        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        'converte o bitmap de Image para iTextImage
        Dim xImage = iTextSharp.text.Image.GetInstance(byImagem, System.Drawing.Imaging.ImageFormat.Png)

        xImage.Alignment = Element.ALIGN_MIDDLE
        xImage.ScaleToFit(byWidht, byHeight)

        'Centraliza Verticalmente
        If byHeight > xImage.ScaledHeight Then
            y += (byHeight - xImage.ScaledHeight) / 2
        End If

        'Centraliza Horizontalmente
        If byWidht > xImage.ScaledWidth Then
            x += (byWidht - xImage.ScaledWidth) / 2
        End If

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
        End If

        'Ajusta posicao na pagina
        xImage.SetAbsolutePosition(x, y)

        'Adiciona conteudo no PDF
        cb.AddImage(xImage)

    End Sub

    ''' <summary>
    ''' Outlines a rectangle with a 1 pt black stroke. y is the bottom edge.
    ''' </summary>
    Public Sub PDFRetangulo(x As Single, y As Single, w As Single, h As Single)

        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
            w *= fPercMeiaFolha
            h *= fPercMeiaFolha
        End If

        cb.SetLineWidth(1.0F)
        cb.SetGrayStroke(0.0F)
        cb.Rectangle(x, y, w, h)
        cb.Stroke()

    End Sub

    ''' <summary>
    ''' A target of 0 means "same as the start", so leaving out xTo gives a vertical line and
    ''' leaving out yTo gives a horizontal one. As a result, 0 cannot be used as a real end
    ''' coordinate.
    ''' </summary>
    Public Sub PDFLinha(x As Single, y As Single, Optional xTo As Single = 0, Optional yTo As Single = 0, Optional byPontilhado As Boolean = False)

        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        If yTo = 0 Then yTo = y
        If xTo = 0 Then xTo = x

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
            xTo *= fPercMeiaFolha
            yTo *= fPercMeiaFolha
        End If

        cb.SetLineWidth(0.5F)
        cb.SetGrayStroke(0.0F)
        cb.MoveTo(x, y)
        cb.LineTo(xTo, yTo)

        If byPontilhado Then
            ' The dash pattern is part of the graphics state at Stroke time, so it still applies
            ' to the path built above. It is reset afterwards so later strokes on the page are
            ' solid.
            cb.SetLineDash(1, 1)
        End If

        cb.Stroke()

        If byPontilhado Then
            cb.SetLineDash(0)
        End If

    End Sub

    ''' <summary>
    ''' Fills the rectangle by stroking a line as thick as the rectangle's height through its
    ''' vertical middle. The colour set last, byColor, is the one Stroke uses.
    ''' </summary>
    Public Sub PDFRetanguloFundo(x As Single, y As Single, byWidht As Single, byHeight As Single, byColor As BaseColor)
        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        y += byHeight / 2

        'Meia Folha
        If fMeiaFolha Then
            x *= fPercMeiaFolha
            y *= fPercMeiaFolha
            byWidht *= fPercMeiaFolha
            byHeight *= fPercMeiaFolha
        End If

        cb.SetLineWidth(byHeight)
        cb.SetGrayStroke(0.0F)
        cb.MoveTo(x, y)
        cb.LineTo(x + byWidht, y)
        cb.SetColorStroke(byColor)
        cb.Stroke()

    End Sub

    ''' <summary>
    ''' Starts a new page when less than 30 pt would remain below the current band. In half-sheet
    ''' mode it instead restarts fY from the page width minus 10 mm and moves the left margin to 610
    ''' pt.
    ''' </summary>
    Public Sub FimDaFolha()
        If fY - fCampoAltura < 30 Then
            If fMeiaFolha Then
                fY = fLargura
                fMargemEsquerda = 610
                fY -= Utilities.MillimetersToPoints(10)
            Else
                fY = fAltura

                fY -= Utilities.MillimetersToPoints(10)
                fPDF.NewPage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to a daily log file in the application's log folder. File number
    ''' 9 is closed first in case it was left open, and On Error Resume Next lets any failure here
    ''' pass silently.
    ''' </summary>
    Public Sub Imprime(ByRef byMSG As String)
        On Error Resume Next

        FileClose(9)
        FileOpen(9, $"{My.Application.Info.DirectoryPath}\log\MailServer {Format(Today, "yyyy-MM-dd")}.txt", OpenMode.Append)

        PrintLine(9, $"({TimeOfDay}) {byMSG}")

        FileClose(9)
        On Error GoTo 0
    End Sub

#End Region

#Region "Quebra de linhas"

    ''' <summary>
    ''' Draws text wrapped by character count, not by measured width, starting at byPosicaoY and
    ''' moving down byEspacamentoEntreLinhas per line. The final Y is returned through the ByRef
    ''' parameter. For a limit of 10, "abc defgh ijklmno" gives "abc defgh" and "ijklmno", with
    ''' WrappedLineCount = 1.
    ''' </summary>
    Private Sub QuebraLinha(byPosicaoX As Integer _
                           , ByRef byPosicaoY As Integer _
                           , byFonte As String _
                           , byTamanho As Single _
                           , byAlinhamento As Integer _
                           , byTipo As Integer _
                           , byTexto As String _
                           , byQtdeCaracteresLinha As Integer _
                           , byEspacamentoEntreLinhas As Integer _
                           , Optional byForeColor As BaseColor = Nothing)

        'Mostra o detalhe na Tela.
        Dim xLinha As String = ""
        Dim xTexto() As String
        Dim xIni As Integer
        Dim xExplodeLinha() As String
        Dim xPosicao As Integer
        Dim cb As PdfContentByte = fPDFWriter.DirectContent

        WrappedLineCount = 0

        ' Existing CRLF breaks are kept, and each piece is wrapped on its own.
        xTexto = Split(byTexto, vbCrLf)

        For xIni = 0 To UBound(xTexto)

            If Len(xTexto(xIni)) <= byQtdeCaracteresLinha Then
                If byForeColor Is Nothing Then
                    cb.SetColorFill(BaseColor.BLACK)
                    PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xTexto(xIni), 0, byForeColor)
                    byPosicaoY -= byEspacamentoEntreLinhas
                Else
                    cb.SetColorFill(byForeColor)
                    PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xTexto(xIni), 0, byForeColor)
                    byPosicaoY -= byEspacamentoEntreLinhas
                End If


            Else

                xLinha = ""

                xExplodeLinha = Split(xTexto(xIni), " ")
                For xPosicao = 0 To UBound(xExplodeLinha)

                    ' A word joins the current line if the line is empty and the word fits, or if
                    ' line + space + word stays within the limit.
                    If (xLinha = "" And Len(xExplodeLinha(xPosicao)) <= byQtdeCaracteresLinha) Or Len(xLinha & " " & xExplodeLinha(xPosicao)) <= byQtdeCaracteresLinha Then
                        If xLinha <> "" Then xLinha += " "
                        xLinha += xExplodeLinha(xPosicao)
                    Else
                        If xLinha = "" Then
                            ' A word longer than the limit on an empty line is cut into chunks,
                            ' and the tail is kept as the start of the next line. For a limit of
                            ' 4, "abcdefghij" draws "abcd" and "efgh" and keeps "ij".
                            Dim xPosicaoLonga As Int64 = 1
                            Do While True
                                If Len(Mid(xExplodeLinha(xPosicao), xPosicaoLonga, Len(xExplodeLinha(xPosicao)))) > byQtdeCaracteresLinha Then
                                    If byForeColor Is Nothing Then
                                        cb.SetColorFill(BaseColor.BLACK)
                                        PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, Mid(xExplodeLinha(xPosicao), xPosicaoLonga, byQtdeCaracteresLinha), 0, byForeColor)
                                        byPosicaoY -= byEspacamentoEntreLinhas
                                        xPosicaoLonga += byQtdeCaracteresLinha
                                    Else
                                        cb.SetColorFill(byForeColor)
                                        PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, Mid(xExplodeLinha(xPosicao), xPosicaoLonga, byQtdeCaracteresLinha), 0, byForeColor)
                                        byPosicaoY -= byEspacamentoEntreLinhas
                                        xPosicaoLonga += byQtdeCaracteresLinha
                                    End If
                                Else
                                    xLinha = Mid(xExplodeLinha(xPosicao), xPosicaoLonga, Len(xExplodeLinha(xPosicao)))
                                    Exit Do
                                End If
                            Loop
                        Else
                            If byForeColor Is Nothing Then
                                cb.SetColorFill(BaseColor.BLACK)
                                PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xLinha, 0, byForeColor)
                                byPosicaoY -= byEspacamentoEntreLinhas
                                xLinha = ""
                                ' Moving the loop counter back one makes the For loop retry the
                                ' same word on the now-empty line.
                                xPosicao -= 1
                                WrappedLineCount += 1
                            Else
                                cb.SetColorFill(byForeColor)
                                PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xLinha, 0, byForeColor)
                                byPosicaoY -= byEspacamentoEntreLinhas
                                xLinha = ""
                                xPosicao -= 1
                                WrappedLineCount += 1
                            End If

                        End If
                    End If

                Next

                ' Draws the words still pending from this line before the next line starts.
                If xLinha <> "" Then
                    ' The last partial line of each piece is drawn here without adding to
                    ' WrappedLineCount.
                    If byForeColor Is Nothing Then
                        cb.SetColorFill(BaseColor.BLACK)
                        PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xLinha)
                        byPosicaoY -= byEspacamentoEntreLinhas
                    Else
                        cb.SetColorFill(byForeColor)
                        PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, xLinha, 0, byForeColor)
                        byPosicaoY -= byEspacamentoEntreLinhas
                    End If
                End If

            End If

        Next

    End Sub
#End Region

End Class
