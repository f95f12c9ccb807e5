' Builds a paginated A4 PDF listing of order records (number, client, delivery date, item lines
' with quantity, extras and notes) from a recordset query, then opens the result. Processar drives
' the run: it opens the query, creates the document on a temporary file, calls the Monta* row
' builders for each record, adds a totals row and moves the temporary file into place. The row
' builders share the vertical cursor fY, the row height fCampoAltura and the caller's page number.
' Each one measures its table first, asks PreparaProximaPagina for a new page with a repeated
' header when the row would cross the bottom limit, then draws it. The PDF* helpers draw at
' absolute coordinates on the writer's direct content, so they only work after Processar has
' created fPDFWriter and opened the document.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports CentralCompumate.Net

Public Class RptComandas

    ''' <summary>
    ''' Stream for the temporary ".tmp" file that the PDF is written to; Processar closes any
    ''' earlier one before creating a new one, and Dispose closes it as well.
    ''' </summary>
    private fs as FileStream
    ''' <summary>
    ''' Processar replaces this with an A4 document that has zero margins; the initial instance lets
    ''' Dispose call Close even when no report was built.
    ''' </summary>
    private fPDF As Document = new Document
    ''' <summary>
    ''' Every PDF* helper draws through this writer's DirectContent, so none of them may run before
    ''' Processar assigns it.
    ''' </summary>
    private fPDFWriter As PdfWriter
    private fArquivo as string

    Private ReadOnly fXml As String

    Public WrappedLineCount As Integer


    ''' <summary>
    ''' Vertical cursor in points, measured up from the page bottom as PDF coordinates are; rows
    ''' move it down by subtracting, and a page break resets it to 10 mm below the top.
    ''' </summary>
    private fY as single
    private fX as single

    private ReadOnly fControleOBS As Single
    ''' <summary>
    ''' Page size starts as 297 × 210 mm in points; Processar overwrites it with iTextSharp's A4
    ''' size (595 × 842 pt), and all the layout arithmetic uses that.
    ''' </summary>
    private fAltura as single = Utilities.MillimetersToPoints(297)
    private fLargura as single = Utilities.MillimetersToPoints(210)
    private fMargemEsquerda As Single
    private fPaginas As integer = 1
    private fCampoComprimento As Single
    ''' <summary>
    ''' Height of the current row slot. Each Monta* method reassigns it before moving fY, and the
    ''' page-break tests and line counts read it, so it must be set before those run.
    ''' </summary>
    private fCampoAltura As Single
    private ReadOnly fMeiaFolha As Boolean = false
    private ReadOnly fPercMeiaFolha As single = 0.50!
    private ReadOnly fXMeiaFolha As Single
    Private ReadOnly fBarra As System.Drawing.Image
    Private ReadOnly fLogo As System.Drawing.Image
    Private ReadOnly fImagem As System.Drawing.Image

    Private ReadOnly fCommander As New Commander
    Private ReadOnly fDb As New Connection

    
    Public Sub New(ByVal byCommander As Commander)
        fCommander = byCommander

    End Sub

    
    

    ''' <summary>
    ''' Closes the document and then the stream, each in its own Try, so a failure on the first
    ''' still lets the second run; errors are ignored.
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
    ''' Runs bySql through OpenService and, when rows come back, writes the report to byArquivo
    ''' &amp; ".tmp", moves it to byArquivo and opens it. byTitulo and bySubTitulo are repeated in
    ''' every page header; with no rows only a message is shown and no file is created.
    ''' </summary>
    Public Sub Processar(ByVal byArquivo As String, ByVal byTitulo As String, ByVal bySubTitulo As String, ByVal bySql As String)
        Dim mRs = new Recordset
        Dim mPagina As Integer = 1

        fAltura = iTextSharp.text.PageSize.A4.Height
        fLargura = iTextSharp.text.PageSize.A4.Width

        fY = fAltura
        ' Centers a 190 mm content width on the page: (595 − 538.6) / 2 ≈ 28.2 pt on each side,
        ' which is also where every row starts.
        fMargemEsquerda = (fLargura - Utilities.MillimetersToPoints(190)) / 2

        fY = fAltura
        fX = fMargemEsquerda
        fPaginas = 1
        fY -= Utilities.MillimetersToPoints(10)
        fX = fMargemEsquerda

        fCampoComprimento = Utilities.MillimetersToPoints(190)
        fCampoAltura = Utilities.MillimetersToPoints(0)
        fY -= fCampoAltura

        fArquivo = byArquivo

        Call mRs.OpenService(bySql, "Comanda", "GERAL", False, True, 0)

        If mRs.EOF Then
            ExibeMensagem("Nenhuma comanda!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If
        ' Closes a stream left by an earlier call so its file handle is not held while the new
        ' temporary file is created.
        If fs IsNot Nothing Then
            fs.Close()
        End If

        fs = new filestream(fArquivo & ".tmp",FileMode.Create)

        ' Zero margins, because every element is placed at absolute coordinates from
        ' fMargemEsquerda and fY rather than through the document flow.
        fPDF = new Document(new Rectangle(fLargura, fAltura),0, 0, 0, 0)

        fPDFWriter = PdfWriter.GetInstance(fPDF, fs)

        ' Open must come before any drawing on DirectContent; the cursor then starts 10 mm below
        ' the top for the first header.
        fPDF.Open()

        fY = fAltura
        fY -= Utilities.MillimetersToPoints(10)
        fPDF.NewPage()

        ' mPagina is passed ByRef everywhere, so page breaks inside the row builders increase the
        ' number that later headers print.
        Call MontaCabecalho(mPagina, byTitulo, bySubTitulo)
        Dim totItens As Decimal = 0

        ' Each record prints its own number/client/date row and then its item; the note, extras
        ' and observation rows appear only when their field is not an empty string.
        While Not mRs.EOF

            Call MontaDados(mRs.Fields("Comanda"), mRs.Fields("Cliente"), CDate(mRs.Fields("DataEntregar")).ToString("dd/MM/yyyy HH:mm"),mPagina, byTitulo, bySubTitulo)

            if not mRs.Fields("ObservacaoComanda") = "" Then
                Call MontaDadosObservacaoComanda(mRs.Fields("ObservacaoComanda"),mPagina, byTitulo, bySubTitulo)
            End If

            Call MontaDadosItem(mRs.Fields("Quantidade"),mRs.Fields("Item"),mPagina, byTitulo, bySubTitulo)

            if not mRs.Fields("Adicionais") = "" Then
                ' Line breaks are removed so the text wraps as a single paragraph inside its table
                ' cell.
                Call MontaDadosAdicionais(Replace(mRs.Fields("Adicionais"),Vbcrlf,""),mPagina, byTitulo, bySubTitulo)
            End If

            if not mRs.Fields("Observacao") = "" Then
                Call MontaDadosObservacao("OBS.: " & Replace(mRs.Fields("Observacao"),Vbcrlf,""),mPagina, byTitulo, bySubTitulo)
            End If

            ' Sums Quantidade over all records for the totals row.
            totItens += mRs.Fields("Quantidade")
            mRs.MoveNext

            ' The separator goes only between records, not after the last one; yTo = 0 makes
            ' PDFLinha draw it horizontally at fY, from the left margin to the right margin, in
            ' light gray 0.9.
            if mRs.EOF = false then
		           Call PDFLinha(fX, fY, fLargura - fMargemEsquerda, 0, 0.5, False, 1, 0.9!)
            End If
        End While

        ' Keeps room for the totals row: with fCampoAltura at 5 mm (≈ 14.17 pt) and the bottom
        ' limit at 842 − 756.85 ≈ 85.15 pt, a new page starts when fY is at or below about 113.5
        ' pt.
        If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + fCampoAltura Then
			     Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)
        End If
        Call MontaTotais(totItens)

        ' Closing the document writes the rest of the PDF into fs; the stream is then closed so
        ' the temporary file can be copied and deleted.
        fPDF.Close()

        fs.Close

        ' File.Copy without overwrite fails when the destination exists, so an earlier report at
        ' the target path is deleted first.
        if file.Exists(fArquivo) then
           System.IO.File.Delete(fArquivo)
        end if
        if file.Exists(fArquivo & ".tmp") then
            File.Copy(fArquivo & ".tmp", fArquivo)
        end if

        if file.Exists(fArquivo & ".tmp") then
            File.Delete(fArquivo & ".tmp")
        end if

        ' Starts the finished file through Process.Start so the user sees the report.
        Process.Start(fArquivo)
    End Sub

    ''' <summary>
    ''' Draws the page header in order: the issue date and page line at the current fY, a 10 mm
    ''' title slot, an optional subtitle, then the 5 mm column-header row. It leaves fY at the
    ''' bottom of that row with fCampoAltura at 5 mm.
    ''' </summary>
    Public Sub MontaCabecalho(ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)
        fCampoAltura = Utilities.MillimetersToPoints(5)
        Call MontaEmitidoEmPagina(mPagina, fY)

        fCampoAltura = Utilities.MillimetersToPoints(10)
        Call MontaTituloReserva(byTitulo, bySubTitulo)

        fCampoAltura = Utilities.MillimetersToPoints(5)
        Call MontaCabecalhoDados()

    End Sub

    ''' <summary>
    ''' Starts a page when forced or when the next slot would drop below the page bottom, resets fY,
    ''' increments the caller's page number and redraws the header. The row builders always pass
    ''' True, so their own bottom-limit test decides.
    ''' </summary>
    Public Sub PreparaProximaPagina(ByVal mPularPagina as boolean, ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)
        If fY - fCampoAltura <= 0 Or mPularPagina Then
            fPDF.NewPage()
            fY = fAltura
            fY -= Utilities.MillimetersToPoints(10)

            mPagina += 1
            Call MontaCabecalho(mPagina, byTitulo, bySubTitulo)
        End If
    End Sub

    ''' <summary>
    ''' byFY is an Integer, so the Single cursor is rounded when it is passed in; neither line moves
    ''' fY. "##000" pads the page number to at least three digits (7 becomes "007"), and alignment 2
    ''' right-aligns it at the right content edge.
    ''' </summary>
    Public Sub MontaEmitidoEmPagina(ByVal byPagina As Integer, ByVal byFY As Integer)
        Call PDFTexto(fMargemEsquerda, byFY, Font.FontFamily.HELVETICA.ToString(), 8, 0,0, "Emitido em " & Date.Now().ToString("dd/MM/yyyy") & " as " & Date.Now().ToString("HH:mm"))
        Call PDFTexto(fMargemEsquerda + Utilities.MillimetersToPoints(190), byFY, Font.FontFamily.HELVETICA.ToString(), 8, 2,0, "Página: " & byPagina.ToString("##000"))
    End Sub

    Public Sub MontaTituloReserva(Byval byTitulo as string, byVAl bySubTitulo as string)
        fX = fMargemEsquerda

        ' The title box is fCampoAltura tall (10 mm when called from MontaCabecalho), with its
        ' bottom at the new fY; alignment 1 centers the text and style 1 makes it bold.
        fY -= fCampoAltura
        Call PDFParagrafo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, 0, Font.FontFamily.HELVETICA.ToString(), 12, 1, 1, byTitulo, 0.8)

        If Not bySubTitulo.Equals("") Then
            ' Drops only half a slot (5 mm), so the subtitle's 10 mm box overlaps the lower half
            ' of the title box and sits close under the title.
            fY -= (fCampoAltura / 2)
            Call PDFParagrafo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, 0, Font.FontFamily.HELVETICA.ToString(), 12, 1, 1, bySubTitulo, 0.8)
        End If
    End Sub

    ''' <summary>
    ''' Draws the shaded column-header band with bold labels; the widths 20 + 140 + 30 mm add up to
    ''' the 190 mm table width, and the data rows use the same column split.
    ''' </summary>
    Public Sub MontaCabecalhoDados() 
        fCampoAltura = Utilities.MillimetersToPoints(5)
        fY -= fCampoAltura
		' The band is painted first and the outline stroked after it, so the border stays visible
		' on top of the fill.
		Call PDFRetanguloFundo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura, BaseColor.LIGHT_GRAY)
		Call PDFRetangulo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura)

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(2) As Double
		Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula("COMANDA", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0)
        mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula("CLIENTE", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 0, 0)
        mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(140)

        mPDFCell = CriaPDFCelula("DATA", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 1, 1, 0)
        mCells.Add(mPDFCell)
		mPDFCell.HorizontalAlignment = Element.ALIGN_CENTER
		mLarguras(2) = Utilities.MillimetersToPoints(30)

        ' The table's top edge is placed 1 pt above the slot's top (fY + fCampoAltura), so the
        ' labels land inside the band drawn just above.
        Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
        Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
    End Sub

    ''' <summary>
    ''' Draws the record's number, client and date row using the pattern the other row builders
    ''' repeat: take a 5 mm slot, measure, break the page if needed, draw, then move fY past any
    ''' wrapped lines.
    ''' </summary>
    Public Sub MontaDados(byVal byComanda as integer, byVal byCliente as string, byval byData as string,ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)
		fCampoAltura = Utilities.MillimetersToPoints(5)
		fY -= fCampoAltura

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(2) As Double
		Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula(byComanda, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED, 0,1,0)
		mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula(byCliente, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,0,0)
		mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(140)

        mPDFCell = CriaPDFCelula(byData, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0,"BLACK")
		mCells.Add(mPDFCell)
		mPDFCell.HorizontalAlignment = Element.ALIGN_CENTER
		mLarguras(2) = Utilities.MillimetersToPoints(30)

        ' True only measures the row's height and draws nothing, so the page-break decision can be
        ' made before anything is drawn.
        Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras, True)
		' With a bottom limit of about 85.15 pt, a 15 pt row and fY = 110: 110 − 14.17 = 95.83 ≤
		' 100.15, so the row moves to a new page.
		If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + mAltura Then
			Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

			' After the new header, fY sits at the bottom of the header row, so a fresh 5 mm slot
			' is taken again before the row is drawn.
			fCampoAltura = Utilities.MillimetersToPoints(5)
			fY -= fCampoAltura
		End If

		mAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
		' Extra lines push fY further down: a height of 30 pt gives 30 / 14.17 ≈ 2.12, which
		' rounds up to 3, so fY drops another 2 × 14.17 ≈ 28.3 pt.
		Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
		If mQtdeLinhas > 1 Then fY -= fCampoAltura * (mQtdeLinhas - 1)
        
    End Sub

    ''' <summary>
    ''' Uses only two columns (20 + 170 mm), so the note in orange-red spans both the client and
    ''' date columns.
    ''' </summary>
    Public Sub MontaDadosObservacaoComanda(byVal byObservacaoComanda as string,ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)

        fCampoAltura = Utilities.MillimetersToPoints(5)
		fY -= fCampoAltura

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(1) As Double
		Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula("", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
		mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula("[OBSERVAÇÃO]: " & byObservacaoComanda, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,0,0, "ORANGERED")
		mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(170)

		Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras, True)
		If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + mAltura Then
			Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

			fCampoAltura = Utilities.MillimetersToPoints(5)
			fY -= fCampoAltura
		End If

		mAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
		Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
		If mQtdeLinhas > 1 Then fY -= fCampoAltura * (mQtdeLinhas - 1)
        
    End Sub

    ''' <summary>
    ''' Shows the quantity and the item joined as "quantity x item" in blue, in the client column,
    ''' with blank cells on either side.
    ''' </summary>
    Public Sub MontaDadosItem(byVal byQtde as decimal, ByVal byItem as string,ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)

        fCampoAltura = Utilities.MillimetersToPoints(5)
		fY -= fCampoAltura

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(2) As Double
		Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula(" ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
		mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula(byQtde & " x " & byItem, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,0,0, "BLUE")
		mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(140)

        mPDFCell = CriaPDFCelula(" ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
		mCells.Add(mPDFCell)
		mPDFCell.HorizontalAlignment = Element.ALIGN_CENTER
		mLarguras(2) = Utilities.MillimetersToPoints(30)

		Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras, True)
		If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + mAltura Then
			Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

			fCampoAltura = Utilities.MillimetersToPoints(5)
			fY -= fCampoAltura
		End If

		mAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
		Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
		If mQtdeLinhas > 1 Then fY -= fCampoAltura * (mQtdeLinhas - 1)
        
    End Sub

    ''' <summary>
    ''' Shows the extras in red in the client column; Processar has already stripped their line
    ''' breaks.
    ''' </summary>
    Public Sub MontaDadosAdicionais(byVal byAdicionais as string,ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)
		fCampoAltura = Utilities.MillimetersToPoints(5)
		fY -= fCampoAltura

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(2) As Double
		Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula(" ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
		mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula(byAdicionais, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,0,0, "RED")
		mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(140)

        mPDFCell = CriaPDFCelula(" ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
		mCells.Add(mPDFCell)
		mPDFCell.HorizontalAlignment = Element.ALIGN_CENTER
		mLarguras(2) = Utilities.MillimetersToPoints(30)

		Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras, True)
		If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + mAltura Then
			Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

			fCampoAltura = Utilities.MillimetersToPoints(5)
			fY -= fCampoAltura
		End If

		mAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
		Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
		If mQtdeLinhas > 1 Then fY -= fCampoAltura * (mQtdeLinhas - 1)
        
    End Sub

    ''' <summary>
    ''' Style 4 underlines the red observation; the "OBS.: " prefix is added by Processar.
    ''' </summary>
    Public Sub MontaDadosObservacao(byVal byObservacao as string,ByRef mPagina As Integer, ByRef byTitulo as string, ByRef bySubTitulo as string)
        fCampoAltura = Utilities.MillimetersToPoints(5)
        fY -= fCampoAltura

        Dim mCells As New List(Of PdfPCell)
        Dim mLarguras(2) As Double
        Dim mPDFCell As PdfPCell

        mPDFCell = CriaPDFCelula("", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
        mCells.Add(mPDFCell)
        mLarguras(0) = Utilities.MillimetersToPoints(20)

        mPDFCell = CriaPDFCelula(byObservacao, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,4,0,0, "RED")
        mCells.Add(mPDFCell)
        mLarguras(1) = Utilities.MillimetersToPoints(140)

        mPDFCell = CriaPDFCelula(" ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,0,1,0)
        mCells.Add(mPDFCell)
        mPDFCell.HorizontalAlignment = Element.ALIGN_CENTER
        mLarguras(2) = Utilities.MillimetersToPoints(30)

        Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras, True)
        If fY - fCampoAltura <= (fAltura - Utilities.MillimetersToPoints(267)) + mAltura Then
            Call PreparaProximaPagina(True, mPagina, byTitulo, bySubTitulo)

            fCampoAltura = Utilities.MillimetersToPoints(5)
            fY -= fCampoAltura
        End If

        mAltura = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
        Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
        If mQtdeLinhas > 1 Then fY -= fCampoAltura * (mQtdeLinhas - 1)
        
    End Sub

    ''' <summary>
    ''' Has no page-break test of its own; Processar checks for room before calling it. The label is
    ''' bold italic (style 3) and the number is bold, in columns of 23 + 167 mm inside a 1 pt
    ''' outline.
    ''' </summary>
    Public Sub MontaTotais(byQtdeItens as decimal)
		fCampoAltura = Utilities.MillimetersToPoints(5)
		fY -= fCampoAltura
		Call PDFRetangulo(fX, fY, fLargura - (fMargemEsquerda * 2), fCampoAltura)

		Dim mCells As New List(Of PdfPCell)
		Dim mLarguras(1) As Double
		Dim mPDFCell As PdfPCell

		mPDFCell = CriaPDFCelula("Total de Itens: ", Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,3,0,0)
		mCells.Add(mPDFCell)
		mLarguras(0) = Utilities.MillimetersToPoints(23)

		mPDFCell = CriaPDFCelula(byQtdeItens, Font.FontFamily.TIMES_ROMAN, 9.75, BaseColor.RED,1,0,0)
		mCells.Add(mPDFCell)
		mLarguras(1) = Utilities.MillimetersToPoints(167)

		Dim mAltura As Double = PDFTabelaLinha(fX, fY + fCampoAltura + 1, mCells, mLarguras)
		Dim mQtdeLinhas As Integer = Math.Ceiling(mAltura / fCampoAltura)
    End Sub

#region "PDF"
    ''' <summary>
    ''' Builds a one-row table that spans the content width, with (x, y) as its top-left corner. It
    ''' draws the table unless bySimularAltura is True, and returns its total height.
    ''' </summary>
    Public Function PDFTabelaLinha(x As Double, ByVal y As Double, pdfPCells As List (Of PdfPCell),ByVal byColumnsWidth() As Double, optional byVal bySimularAltura As Boolean = false) As Double

        Dim mPDFDoc As PdfContentByte = fPDFWriter.DirectContent
        Dim mTable As New PdfPTable(byColumnsWidth.Length)
        Dim mColumns(byColumnsWidth.Length - 1) As integer
        Dim mItem As PdfPCell

        mTable.TotalWidth = fLargura - (fMargemEsquerda * 2)
        mTable.LockedWidth = True
        mTable.HorizontalAlignment = PdfPCell.ALIGN_LEFT

        For mt As Integer = 0 To byColumnsWidth.Length - 1
            ' Converting to Integer rounds each width (56.69 pt becomes 57); SetWidths treats the
            ' values as proportions of the locked total width, so only their ratios matter.
            mColumns(mt) = byColumnsWidth(mt)
        Next
        mTable.SetWidths(mColumns)

        For Each mItem in PdfPCells
            mTable.AddCell(mItem)
        Next

        If bySimularAltura = False Then
            ' Rows 0 to −1 means all rows; y is the top edge and the rows extend downward from it.
            mTable.WriteSelectedRows(0, -1, x, y, mPDFDoc)
        End If

        ' TotalHeight can be computed without drawing because LockedWidth fixes the width the text
        ' wraps to.
        Return mTable.TotalHeight
    End Function

    ''' <summary>
    ''' Color names are matched without regard to case, and any unknown or empty name gives black.
    ''' byStyle holds iTextSharp font flags (1 bold, 2 italic, 4 underline), and byBorda is a side
    ''' bitmask (15 for all four sides, 0 for none).
    ''' </summary>
    Public Function CriaPDFCelula(Byval byText as string, byVal byFontFamily as Font.FontFamily, ByVal byFontSize as Double, ByVal byBorderColor As BaseColor,optional ByVal byStyle As Integer = 0, optional ByVal byAlinhamento as integer = PdfPCell.ALIGN_CENTER,optional ByVal byBorda As Integer = 15,optional ByVal byForeColor As String = "") As PdfPCell

        Dim mForeColor As BaseColor = BaseColor.BLACK
        If byForeColor.Equals("") = False Then
            If byForeColor.ToUpper().Equals("RED") Then
                mForeColor = BaseColor.RED
            ElseIf byForeColor.ToUpper().Equals("GREEN") Then
                mForeColor = New BaseColor(System.Drawing.Color.DarkGreen)
            ElseIf byForeColor.ToUpper().Equals("BLUE") Then
                mForeColor = BaseColor.BLUE
            ElseIf byForeColor.ToUpper().Equals("YELLOW") Then
                mForeColor = New BaseColor(System.Drawing.ColorTranslator.FromHtml("#ffde00"))
            ElseIf byForeColor.ToUpper().Equals("ORANGERED") Then
                mForeColor = New BaseColor(System.Drawing.Color.OrangeRed)
            Else
                mForeColor = BaseColor.BLACK
            End If
        End If

        Dim mCell As New PdfPCell(New Phrase(byText,new Font(byFontFamily, byFontSize,byStyle,mForeColor)))
        mCell.HorizontalAlignment = byAlinhamento

        mCell.Border = byBorda
        ' Every caller in this class passes 0 for byBorda, so no border is drawn and this color
        ' has no visible effect.
        mCell.BorderColor = byBorderColor

        Return mCell
    End Function

    ''' <summary>
    ''' Writes one line of text at an absolute point. byAlinhamento 0, 1 or 2 places the text left
    ''' of, centered on or right of x, and byRotation is in degrees.
    ''' </summary>
    Public Sub PDFTexto(ByVal x As Single, ByVal y As Single, byFonte As String, ByVal byTamanho As Single, ByVal byAlinhamento As Integer, ByVal byTipo as integer, ByVal byTexto As StrinG,optional ByVal byRotation As Single=0,optional ByVal byForeColor As BaseColor=Nothing)
        Dim mCB As PdfContentByte = fPDFWriter.DirectContent

        If fMeiaFolha Then
            x = x * (fPercMeiaFolha)
            y = y * (fPercMeiaFolha)
            byTamanho = byTamanho * (fPercMeiaFolha)
        End If

        mCB.BeginText()
        Dim mFont As Font
        ' Maps the enum name "TIMES_ROMAN" to the registered name "Times-Roman"; other names go
        ' straight to FontFactory. The 60 only selects the font, because SetFontAndSize applies
        ' byTamanho.
        If byFonte = "TIMES_ROMAN" Then
            mFont = iTextSharp.text.FontFactory.GetFont("Times-Roman", 60, byTipo)
        Else
            mFont = iTextSharp.text.FontFactory.GetFont(byFonte, 60, byTipo)
        End If
        mCB.SetFontAndSize(mFont.BaseFont, byTamanho)

        ' With no color given, the text is black.
        If byForeColor Is Nothing Then
            mCB.SetColorFill(BaseColor.BLACK)
        Else
            mCB.SetColorFill(byForeColor)
        End If

        mCB.ShowTextAligned(byAlinhamento, byTexto, x, y, byRotation)

        mCB.EndText()
    End Sub

    ''' <summary>
    ''' Lays text out inside the box from (x, y) to (x + w, y + h) with a single Go, so text that
    ''' does not fit is not drawn. Line spacing is the font size times byEspacoEntreLinhas, for
    ''' example 12 × 0.8 = 9.6 pt.
    ''' </summary>
    Public Sub PDFParagrafo(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, byIndentar As Single, ByVal byFonte As String, ByVal byTamanho As Single, ByVal byAlinhamento As Integer, ByVal byTipo As Integer, ByVal byTexto As String,optional ByVal byEspacoEntreLinhas as single=0.8,Optional ByVal byMultiline As Boolean = False)
        Dim mCB As PdfContentByte = fPDFWriter.DirectContent

        If fMeiaFolha Then
            x = x * (fPercMeiaFolha)
            y = y * (fPercMeiaFolha)
            w = w * (fPercMeiaFolha)
            h = h * (fPercMeiaFolha)
        End If

        Dim mColumn As New ColumnText(mCB)
        mColumn.SetSimpleColumn(x, y, x + w, y + h)
        mColumn.Alignment = byAlinhamento

        Dim mFont As Font = iTextSharp.text.FontFactory.GetFont(byFonte, byTamanho, byTipo)
        Dim mTexto As New Paragraph(byTexto, mFont)
        ' The alignment is set on both the column and the paragraph because AddText (text mode)
        ' follows the column's alignment, while AddElement (composite mode) follows the
        ' paragraph's.
        mTexto.Alignment = byAlinhamento
        mTexto.Leading = 0
        mTexto.MultipliedLeading = byEspacoEntreLinhas
        mTexto.SpacingAfter = 0
        mTexto.SpacingBefore = 0
        mColumn.SetIndent(byIndentar,True)

        If byMultiline Then
            mColumn.AddElement(CType(mTexto, IElement))
        Else
            mColumn.AddText(CType(mTexto, Phrase))
        End If

        mColumn.Go()
    End Sub

    ''' <summary>
    ''' Fits the image inside a byWidht × byHeight box with its bottom-left at (x, y), keeping the
    ''' aspect ratio and centering any leftover space; note that height comes before width in the
    ''' parameters.
    ''' </summary>
    Public Sub PDFImagem(ByVal x As Single, ByVal y As Single, ByVal byImagem As System.Drawing.Image, ByVal byHeight As Single, ByVal byWidht As Single)
		Dim mCB As PdfContentByte = fPDFWriter.DirectContent

		Dim mPicture As Image
		mPicture = Image.GetInstance(byImagem, ImageFormat.Png)

		mPicture.Alignment = Image.ALIGN_MIDDLE
		mPicture.ScaleToFit(byWidht, byHeight)
		' For example, a 100 × 50 box and a square image scaled to 50 × 50 gives x += (100 − 50) /
		' 2 = 25, with y unchanged.
		If byHeight > mPicture.ScaledHeight Then
			y += (byHeight - mPicture.ScaledHeight) / 2
		End If
		If byWidht > mPicture.ScaledWidth Then
			x += (byWidht - mPicture.ScaledWidth) / 2
		End If

		If fMeiaFolha Then
			x = x * (fPercMeiaFolha)
			y = y * (fPercMeiaFolha)
		End If

		mPicture.SetAbsolutePosition(x, y)
		mCB.AddImage(mPicture)
	End Sub

	''' <summary>
	''' Strokes a 1 pt black outline whose bottom-left corner is (x, y).
	''' </summary>
	Public Sub PDFRetangulo(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
		Dim mCB As PdfContentByte = fPDFWriter.DirectContent

		If fMeiaFolha Then
			x = x * (fPercMeiaFolha)
			y = y * (fPercMeiaFolha)
			w = w * (fPercMeiaFolha)
			h = h * (fPercMeiaFolha)
		End If

		mCB.SetLineWidth(1)
		mCB.SetGrayStroke(0)           'black
		mCB.Rectangle(x, y, w, h)
		mCB.Stroke()
	End Sub

    ''' <summary>
    ''' A zero xTo or yTo means "same as the start", so a horizontal or vertical line needs only one
    ''' end coordinate, and an end coordinate of exactly 0 cannot be reached. byGrayStroke runs from
    ''' 0 (black) to 1 (white).
    ''' </summary>
    Public Sub PDFLinha(ByVal x As Single, ByVal y As Single, Optional ByVal xTo As Single = 0, Optional ByVal yTo As Single = 0, Optional ByVal byLineH As Double = 0.5, Optional ByVal byPontilhado As Boolean = False, Optional ByVal byUnitsOnDash As Double = 1, Optional ByVal byGrayStroke As Double = 0)
        Dim mCB As PdfContentByte = fPDFWriter.DirectContent

        If yTo = 0 Then yTo = y
        If xTo = 0 Then xTo = x

        If fMeiaFolha Then
            x = x * (fPercMeiaFolha)
            y = y * (fPercMeiaFolha)
            xTo = xTo * (fPercMeiaFolha)
            yTo = yTo * (fPercMeiaFolha)
        End If

        mCB.SetLineWidth(byLineH)
        mCB.SetGrayStroke(byGrayStroke)
        mCB.MoveTo(x, y)
        mCB.LineTo(xTo, yTo)
        ' The dash pattern applies when the path is stroked, so it can be set after the path is
        ' built; it is reset afterward so later strokes are solid.
        If byPontilhado Then
            mCB.SetLineDash(byUnitsOnDash, 1)
        End If
        mCB.Stroke()
        If byPontilhado Then mCB.SetLineDash(0)
    End Sub

    ''' <summary>
    ''' Fills a band by stroking a line as thick as the band, along its middle at y + h/2, so the
    ''' color covers y to y + h between x and x + byWidht.
    ''' </summary>
    Public Sub PDFRetanguloFundo(byVal x As Single, byval y As Single, byval byWidht As single, ByVal byHeight as single,byVal byColor As BaseColor)
		Dim mCB As PdfContentByte = fPDFWriter.DirectContent

		y += byHeight / 2

		If fMeiaFolha Then
			x = x * (fPercMeiaFolha)
			y = y * (fPercMeiaFolha)
			byWidht = byWidht * (fPercMeiaFolha)
			byHeight = byHeight * (fPercMeiaFolha)
		End If

		mCB.SetLineWidth(byHeight)
		mCB.SetGrayStroke(0) 'black
		mCB.MoveTo(x, y) 'left top
		mCB.LineTo(x + byWidht, y) 'right top
		' The color set here replaces the gray set above, because the stroke color in effect when
		' Stroke runs is the one used.
		mCB.SetColorStroke(byColor)
		mCB.Stroke()
	End Sub

#End Region

    ''' <summary>
    ''' When fewer than 30 pt would remain below the next slot, moves to a new page and resets fY to
    ''' 10 mm below the top.
    ''' </summary>
    Public Sub FimDaFolha()

        'Verifica se já não chegou no final da página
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
    ''' Appends a line stamped with the time of day to a daily text file under the application's log
    ''' folder. File number 9 is closed first in case it was left open, and On Error Resume Next
    ''' makes any failure, such as a missing folder, silent.
    ''' </summary>
    Public sub Imprime(byref byMSG as String)
        On Error Resume Next
        FileClose(9)
        FileOpen(9, My.Application.Info.DirectoryPath & "\log\MailServer " & Format(Today(), "yyyy-MM-dd") & ".txt", OpenMode.Append)
        PrintLine(9, "(" & TimeOfDay & ") " & bymsg)
        FileClose(9)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Word-wraps text by character count, not by measured width, and prints each line through
    ''' PDFTexto, moving byPosicaoY (ByRef) down by the spacing after each one. Example with a limit
    ''' of 10 and "abc defgh ijklmnopqrstuv": the output lines are "abc defgh", "ijklmnopqr" and
    ''' "stuv", and WrappedLineCount ends at 1.
    ''' </summary>
    Private Sub QuebraLinha(byVal byPosicaoX as integer, byref byPosicaoY as integer, byVal byFonte As String, ByVal byTamanho As Single, ByVal byAlinhamento As Integer, ByVal byTipo as integer, ByVal byTexto As StrinG,ByVal byQtdeCaracteresLinha As integer, byVal byEspacamentoEntreLinhas as integer, optional byval byForeColor As BaseColor = Nothing)
        Dim mTextos() As String
        Dim mPalavras() As String

        Dim mLinha As String = ""

        Dim mSuperiorLinha As integer
        Dim mSuperiorPalavras As integer

		Dim mCB As PdfContentByte = fPDFWriter.DirectContent

		WrappedLineCount = 0
		' Each CRLF-separated line is wrapped on its own, so explicit breaks are always kept.
		mTextos = Split(byTexto, vbCrLf)
		For mSuperiorLinha = 0 To UBound(mTextos)
			' A line within the limit is printed whole without being split into words.
			If Not Len(mTextos(mSuperiorLinha)) > byQtdeCaracteresLinha Then
				'Exibe a linha
                If byForeColor is Nothing then
                    mCB.SetColorFill(BaseColor.BLACK)
				    Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mTextos(mSuperiorLinha), 0, byForeColor)
				    byPosicaoY -= byEspacamentoEntreLinhas
			    Else
                    mCB.SetColorFill(byForeColor)
				    Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mTextos(mSuperiorLinha), 0, byForeColor)
                    byPosicaoY -= byEspacamentoEntreLinhas
                End If
			Else
				mLinha = ""
				mPalavras = Split(mTextos(mSuperiorLinha), " ")
				For mSuperiorPalavras = 0 To UBound(mPalavras)

					'Carrega a primeira palavra da frase, mesmo que seja maior que a quantidade de caracteres permitidas
					If mLinha = "" And Len(mPalavras(mSuperiorPalavras)) <= byQtdeCaracteresLinha Or Len(mLinha & " " & mPalavras(mSuperiorPalavras)) <= byQtdeCaracteresLinha Then
						If mLinha <> "" Then mLinha = mLinha & " "
						mLinha = mLinha & mPalavras(mSuperiorPalavras)
					Else
						If mLinha = "" Then
							' A word longer than the limit on an empty line is printed in
							' full-limit chunks; a 14-character word with a limit of 10 prints 10
							' characters, and the last 4 characters start the next line.
							Dim mPos As long = 1
							Do
								If Len(Mid(mPalavras(mSuperiorPalavras), mPos, Len(mPalavras(mSuperiorPalavras)))) > byQtdeCaracteresLinha Then
                                    If byForeColor is Nothing then
                                        mCB.SetColorFill(BaseColor.BLACK)
									    Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, Mid(mPalavras(mSuperiorPalavras), mPos, byQtdeCaracteresLinha), 0, byForeColor)
									    byPosicaoY -= byEspacamentoEntreLinhas
									    mPos += byQtdeCaracteresLinha
								    Else
                                        mCB.SetColorFill(byForeColor)
									    Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, Mid(mPalavras(mSuperiorPalavras), mPos, byQtdeCaracteresLinha), 0, byForeColor)
                                        byPosicaoY -= byEspacamentoEntreLinhas
									    mPos += byQtdeCaracteresLinha
								    End If
								Else
									mLinha = Mid(mPalavras(mSuperiorPalavras), mPos, Len(mPalavras(mSuperiorPalavras)))
									Exit Do
								End If
							Loop
						Else
                            If byForeColor is Nothing then
                                mCB.SetColorFill(BaseColor.BLACK)
                                Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mLinha, 0, byForeColor)
                                byPosicaoY -= byEspacamentoEntreLinhas
                                mLinha = ""
                                ' Steps back so the word that did not fit is tried again on the
                                ' now empty line. WrappedLineCount counts these breaks.
                                mSuperiorPalavras -= 1
                                WrappedLineCount += 1
                            else
                                mCB.SetColorFill(byForeColor)
                                Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mLinha, 0, byForeColor)
                                byPosicaoY -= byEspacamentoEntreLinhas
                                mLinha = ""
                                mSuperiorPalavras -= 1
                                WrappedLineCount += 1
                            End If
						End If
					End If
				Next
				' Prints what is left of this wrapped line before the next line starts.
				If mLinha <> "" Then
                    If byForeColor is Nothing Then
                        mCB.SetColorFill(BaseColor.BLACK)
                        Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mLinha)
                        byPosicaoY -= byEspacamentoEntreLinhas
                    Else
                        mCB.SetColorFill(byForeColor)
                        Call PDFTexto(byPosicaoX, byPosicaoY, byFonte, byTamanho, byAlinhamento, byTipo, mLinha, 0, byForeColor)
                        byPosicaoY -= byEspacamentoEntreLinhas
                    End If
				End If
			End If
		Next
    End sub
End Class
