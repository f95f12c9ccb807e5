' Builds 48-column ESC/POS text for thermal printers (headers, titles, footers and delivery
' banners) and sends finished jobs either over a raw TCP socket or through RawPrinterHelper. The
' sector routines query which production sectors, each with its printer IP, port and model, hold
' items of a comanda. They build one job per sector with the MontaImpressao_* builders, pass it to
' Imprimir_TCPIP, and on success may advance item status in the Comanda table. Imprimir_TCPIP
' returns an empty string on success and an error text otherwise, which callers show with
' ExibeMensagem. Global settings (glTerminal, glCaminhoLogo, glImprimirComandaTCPIP and others)
' steer every routine, and glSQL1/glSQL2 are shared as scratch SQL buffers, so their contents do
' not survive between calls.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports CentralCompumate
Imports CentralCompumate.Net
Imports System.Drawing.Imaging
Imports System.Net.Sockets
Imports System.Drawing
Imports System.Data.SqlClient

Partial Module Module3


#Region "Impressão Genérica TCP/IP para Impressoras Térmicas"

    ''' <summary>
    ''' Returns a ruled block with the table/comanda line right-aligned to 48 columns. With mesa 5
    ''' and comanda 123 the padding is 33-(1+3)=29 spaces, and "MESA: "(6)+1+29+"COMANDA: "(9)+3 =
    ''' 48. The combined digit count must stay at or below 33, or StrDup gets a negative count.
    ''' </summary>
    Public Function MontaCabecalhoImpressaoTCPIP(ByVal byMesa As Integer, ByVal byComanda As Double) As String
        Dim STR As String

        ' 48 characters is the line width every builder here assumes.
        STR = StrDup(48, "-") & vbCrLf

        If byMesa <> 0 Then
            STR = STR & MudaFonte_ESC_POS("MESA: " & byMesa & StrDup(33 - (Len(byMesa.ToString) + Len(byComanda.ToString)), " ") & "COMANDA: " & byComanda, True, True, False, False) & vbCrLf
        Else
            ' With no table, 39 minus the comanda's digit count in spaces plus the 9-character
            ' "COMANDA: " label pushes the number flush against column 48.
            STR = STR & MudaFonte_ESC_POS(StrDup(39 - Len(byComanda.ToString), " ") & "COMANDA: " & byComanda, True, True, False, False) & vbCrLf
        End If

        STR = STR & StrDup(48, "-") & vbCrLf

        MontaCabecalhoImpressaoTCPIP = STR
    End Function

    ''' <summary>
    ''' Looks up the production sector by code and returns a rule plus its name centred in 48
    ''' columns. If no sector row exists, it returns an empty string, so callers get no title at
    ''' all.
    ''' </summary>
    Public Function MontaTituloCabecalhoImpressaoTCPIP(ByVal bySetor As Integer) As String
        Dim STR As String = ""
        Dim mReg As New Recordset
        Dim bySQL As String

        bySQL = "select * from TouchSetorProducao where Codigo = " & bySetor
        mReg.OpenService(bySQL, "TouchSetorProducao", "GERAL", False, True, 0)

        If Not mReg.EOF Then
            STR = STR & StrDup(48, "-") & vbCrLf

            STR = STR & MudaFonte_ESC_POS(CentralizarTexto(mReg.Fields("nome"), 48, False), True, True, False, False) & vbCrLf
        End If

        MontaTituloCabecalhoImpressaoTCPIP = STR
    End Function

    ''' <summary>
    ''' When bySetor is 0, the padding brings the terminal part to 29 columns: "Terminal:
    ''' "(10)+digits+3 spaces+(16-digits). With a sector it is 10+digits+3+"Setor: "(7)+sector
    ''' digits+(9-digits-sector digits), also 29. The 19-character "dd/MM/yyyy HH:mm:ss" stamp then
    ''' ends at column 48. The padding counts glTerminal's digits, so a byTerminal of a different
    ''' length shifts the date.
    ''' </summary>
    Public Function MontaRodapeImpressaoTCPIP(ByVal byData As Date, ByVal bySetor As Integer, Optional ByVal byTerminal As Double = 0.0R) As String
        Dim STR As String = ""
        Dim mReg As New Recordset

        Dim bySQL As String

        ' A zero terminal means "use this station's terminal".
        If byTerminal = 0.0R Then byTerminal = glTerminal

        STR = STR & "Terminal: " & byTerminal & "   "

        If bySetor = 0 Then
            STR = STR & StrDup(48 - (32 + Len(glTerminal.ToString)), " ")
        Else
            STR = STR & "Setor: " & bySetor & StrDup(48 - (39 + Len(glTerminal.ToString) + Len(bySetor.ToString)), " ")
        End If

        ' The database server's clock is preferred so every terminal prints the same time. byData
        ' is used only when the query returns no row.
        bySQL = "select GETDATE() as DataHora"
        mReg.OpenService(bySQL, "Hora", "GERAL", False, True, 0)
        If Not mReg.EOF Then
            STR = STR & Convert.ToDateTime(mReg.Fields("DataHora")).ToString("dd/MM/yyyy") & " "
            STR = STR & Convert.ToDateTime(mReg.Fields("DataHora")).ToString("HH:mm:ss") & vbCrLf
        Else
            STR = STR & byData.ToString("dd/MM/yyyy") & " "
            STR = STR & byData.ToString("HH:mm:ss") & vbCrLf
        End If

        If glVendedor <> 0 Then
            bySQL = "select Nome from Vendedor where Codigo = " & glVendedor
            mReg.OpenService(bySQL, "Vendedor", "GERAL", False, True, 0)
            If Not mReg.EOF Then
                ' The attendant name is cut with Left to 34 minus Len(glVendedor) characters to
                ' keep the line within the width.
                STR = STR & "Atendente: " & glVendedor & " - " & Left(mReg.Fields("Nome"), 34 - Len(glVendedor)) & vbCrLf
            End If
        End If

        ' Appends glAvancarRodapeLinhas empty lines. A value of zero or less adds none.
        For i As Integer = 1 To glAvancarRodapeLinhas
            STR = STR & vbCrLf
        Next

        MontaRodapeImpressaoTCPIP = STR
    End Function

    ''' <summary>
    ''' Returns the delivery banner for a delivery order. The SQL picks 'TELE ENTREGA' when a
    ''' delivery address field is filled and '  VEM BUSCAR' when only the pickup field is. Origin-1
    ''' orders count only when StatusPedido is non-zero. The label defaults to 'TELE ENTREGA' when
    ''' no row matches.
    ''' </summary>
    Public Function MontaCabecalhoTeleEntrega(ByVal byConferencia As Boolean, Optional ByVal byComandaTeleEntrega As Double = 0.0R) As String
        Dim STR As String = ""
        Dim bySQL As String
        Dim byTeleEntrega As String = "TELE ENTREGA"
        Dim mReg As New Recordset

        ' '  VEM BUSCAR' carries two leading spaces so both labels are 12 characters and the
        ' conference line lands at exactly 48 columns.
        bySQL = $"SELECT 
                   (CASE WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.TeleEntrega, '') <> '') THEN 'TELE ENTREGA'
                   WHEN (ComandaTeleEntrega.Origem = 1 AND ComandaTeleEntrega.StatusPedido <> 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') OR (ComandaTeleEntrega.Origem = 0 AND ISNULL(ComandaTeleEntrega.Entrega, '') <> '') THEN '  VEM BUSCAR'
                   ELSE 'TELE ENTREGA' END) AS Nome  
                   From ComandaTeleEntrega 
                   WHERE ComandaTeleEntrega = {byComandaTeleEntrega}"

        mReg.OpenService(bySQL, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If Not mReg.EOF Then
            byTeleEntrega = mReg.Fields("Nome")
        End If

        If byConferencia Then
            ' In conference mode, stores outside SC also get a line naming the delivery option,
            ' wrapped by MudaFonte_ESC_POS only when glImprimirItensNegrito is set.
            If glUF <> "SC" Then

                Dim rsTeleEntrega As New Recordset
                ' The triple Replace swaps decimal and thousands separators through a ';'
                ' placeholder, so a stored value such as 12.50 prints as "R$ 12,50". Options with
                ' a zero value print the name alone.
                glSQL1 = "Select case when TouchTeleEntregaOpcoes.Valor > 0 then TouchTeleEntregaOpcoes.Nome + ' (R$ ' + Replace(Replace(Replace(Convert(varchar(1000), TouchTeleEntregaOpcoes.Valor), '.', ';'), ',', '.'), ';', ',') + ')' else TouchTeleEntregaOpcoes.Nome end as Nome  "
                glSQL1 += "From TouchTeleEntregaOpcoes "
                glSQL1 += "Inner Join ComandaTeleEntrega on ComandaTeleEntrega.Entrega = TouchTeleEntregaOpcoes.Codigo "
                glSQL1 += "where Tipo = 0 and ComandaTeleEntrega.ComandaTeleEntrega = " & byComandaTeleEntrega
                rsTeleEntrega.OpenService(glSQL1, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)

                If Not rsTeleEntrega.EOF Then
                    Dim stringEntrega As String
                    stringEntrega = StrDup(48, "-") & vbCrLf

                    stringEntrega &= CentralizarTexto(Justifica("Entrega: " & rsTeleEntrega.Fields("Nome"), 48, 0, 0, 0, ""), 48, False)

                    If glImprimirItensNegrito Then
                        STR &= MudaFonte_ESC_POS(stringEntrega, True, False, False, False) & vbCrLf
                    Else
                        STR &= stringEntrega & vbCrLf
                    End If

                End If
            End If

            STR &= StrDup(48, "-") & vbCrLf
            ' "(CONFERENCIA - RESUMO)" is 22 characters; with 14 spaces and the 12-character label
            ' the line is 48.
            STR &= MudaFonte_ESC_POS("(CONFERENCIA - RESUMO)" & StrDup(14, " ") & byTeleEntrega, True, True, False, False) & vbCrLf

        Else
            STR &= StrDup(48, "-") & vbCrLf
            ' Trim removes the leading spaces of '  VEM BUSCAR', so both labels start after the
            ' same 18-space indent.
            STR &= MudaFonte_ESC_POS(Space(18) & Trim(byTeleEntrega), True, True, False, False) & vbCrLf
        End If

        Return STR

    End Function


    ''' <summary>
    ''' Fixed pickup banner with no database lookup. In conference mode it is 22+16+10 = 48 columns;
    ''' otherwise the label follows a 19-space indent.
    ''' </summary>
    Public Function MontaCabecalhoVemBuscar(ByVal byConferencia As Boolean) As String
        MontaCabecalhoVemBuscar = StrDup(48, "-") & vbCrLf

        If byConferencia Then
            MontaCabecalhoVemBuscar = MontaCabecalhoVemBuscar & MudaFonte_ESC_POS("(CONFERENCIA - RESUMO)" & StrDup(16, " ") & "VEM BUSCAR", True, True, False, False) & vbCrLf
        Else
            MontaCabecalhoVemBuscar = MontaCabecalhoVemBuscar & MudaFonte_ESC_POS(StrDup(19, " ") & "VEM BUSCAR", True, True, False, False) & vbCrLf
        End If

    End Function

    ''' <summary>
    ''' Sends Message to one printer and returns an empty string on success or when the message is
    ''' empty or a bare line break. Port 0 selects RawPrinterHelper.SendBytesToPrinter_2 with
    ''' PrinterIP as its target instead of a socket. Exceptions in that branch are not caught here
    ''' and reach the caller.
    ''' </summary>
    Public Function Imprimir_TCPIP(ByVal MarcaModelo As String, ByVal PrinterIP As String, Optional ByVal PrinterPort As Integer = 9100, Optional ByVal Message As String = "") As String
        Dim STR As String

        Imprimir_TCPIP = ""

        If Message = "" Or Message = vbCrLf Then
            Exit Function
        End If

        If PrinterPort = 0 Then

            ' The model-specific cut sequence goes after the text, so the paper is cut after the
            ' last segment and logo.
            Message = Message & CortaPapel(MarcaModelo)

            If glCaminhoLogo <> "" Then
                Dim bmLOGO As Bitmap
                Dim iWidth As Integer
                Dim bytesLogo As Byte()

                bmLOGO = Image.FromFile(glCaminhoLogo, True)

                ' The logo width feeds ConvertImagetoBytes as 24 minus half of width/12. A
                ' 288-pixel-wide image gives 24-(24/2) = 12.
                iWidth = CInt(24 - ((bmLOGO.Width / 12) / 2))

                bytesLogo = ConvertImagetoBytes(bmLOGO, iWidth)
                bmLOGO.Dispose()

                Dim i As Byte = 0

                ' Each "{([LOGOTIPO])}" marker is replaced by the logo bytes. Segments go out in
                ' order, with the logo before every segment except the first, so
                ' "A{([LOGOTIPO])}B" sends A, logo, B. A message without the marker is a single
                ' segment and gets no logo.
                For Each STR In Split(Message, "{([LOGOTIPO])}")
                    If i > 0 Then
                        RawPrinterHelper.SendBytesToPrinter_2(PrinterIP, bytesLogo)
                    End If

                    i += 1

                    ' Text is encoded as code page IBM860 so Portuguese accented characters map to
                    ' the printer's character table.
                    Dim bytesTexto() As Byte = System.Text.Encoding.GetEncoding("IBM860").GetBytes(STR)
                    RawPrinterHelper.SendBytesToPrinter_2(PrinterIP, bytesTexto)

                Next

            Else
                Dim bytesTexto() As Byte = System.Text.Encoding.GetEncoding("IBM860").GetBytes(Message)
                RawPrinterHelper.SendBytesToPrinter_2(PrinterIP, bytesTexto)
            End If

            Exit Function
        End If

        Dim TCPIPclient As TcpClient = Nothing
        Dim NetStr As NetworkStream

        Try
            TCPIPclient = ConnectIP(PrinterIP, PrinterPort, 5000)

            ' One-second send and receive timeouts make a stalled printer fail the write with an
            ' exception, caught below, instead of blocking the caller.
            TCPIPclient.SendTimeout = 1000
            TCPIPclient.ReceiveTimeout = 1000

            NetStr = TCPIPclient.GetStream()

            ' The job is written only when the stream is both writable and readable. Otherwise the
            ' client is closed and a message is returned for the caller to display.
            If NetStr.CanWrite And NetStr.CanRead Then

                Message &= CortaPapel(MarcaModelo)

                If glCaminhoLogo <> "" Then
                    Dim bmLOGO As Bitmap
                    Dim iWidth As Integer
                    Dim bytesLogo As Byte()

                    bmLOGO = Image.FromFile(glCaminhoLogo, True)

                    iWidth = CInt(24 - ((bmLOGO.Width / 12) / 2))

                    bytesLogo = ConvertImagetoBytes(bmLOGO, iWidth)
                    bmLOGO.Dispose()

                    Dim i As Byte = 0

                    For Each STR In Split(Message, "{([LOGOTIPO])}")
                        If i > 0 Then
                            NetStr.Write(bytesLogo, 0, bytesLogo.Length)
                        End If

                        i += 1


                        Dim bytesTexto() As Byte = System.Text.Encoding.GetEncoding("IBM860").GetBytes(STR)
                        NetStr.Write(bytesTexto, 0, bytesTexto.Length)

                    Next
                Else
                    Dim bytesTexto() As Byte = System.Text.Encoding.GetEncoding("IBM860").GetBytes(Message)
                    NetStr.Write(bytesTexto, 0, bytesTexto.Length)
                End If

                NetStr.Close()
                TCPIPclient.Close()
                Imprimir_TCPIP = ""
            Else
                If Not NetStr.CanRead Then
                    TCPIPclient.Close()
                    Imprimir_TCPIP = "Não é possível escrever dados no stream!"
                Else
                    If Not NetStr.CanWrite Then
                        TCPIPclient.Close()
                        Imprimir_TCPIP = "Não é possível ler dados do stream!"
                    End If
                End If
            End If

            TCPIPclient.Close()
        Catch exp As Exception
            ' Closing the client closes its stream too.
            If TCPIPclient IsNot Nothing Then TCPIPclient.Close()
            ' The exception text becomes the return value, so callers report socket and connection
            ' failures the same way as the stream checks.
            Imprimir_TCPIP = exp.Message
        End Try

    End Function

    ''' <summary>
    ''' Prints a conference copy on the local printer: once when byUmaVia is set, otherwise
    ''' glViasConferenciaTeleEntregaVemBuscar times. Each copy is rebuilt from an optional
    ''' barcode/QR prefix, the first-line correction and either the delivery or the pickup layout.
    ''' The status list passed covers 0, 10, 20, 21, 30 and 40.
    ''' </summary>
    Public Sub ImprimirConferenciaImpressoraLocal(ByVal byComanda As Double, ByVal byComandaTipo As ComandaTipo, Optional ByVal byUmaVia As Boolean = True)
        Dim STR As String

        Dim byVias As Integer

        If byUmaVia Then
            byVias = 1
        Else
            byVias = glViasConferenciaTeleEntregaVemBuscar
        End If

        For i As Integer = 1 To byVias
            STR = ""

            If glImprimirQRCodeNaConferencia Or glImprimirBarcodeNaConferencia Then
                STR = Print_BARCODE_1D_2D(byComanda, glImprimirBarcodeNaConferencia, glImprimirQRCodeNaConferencia, glImpressora_Local_USB)
            End If
            ' The correction is applied even when no barcode was generated, so every copy starts
            ' with the same font reset or padding.
            STR = CorrigePrimeiraLinhaPontilhadoElginBematech(STR)

            If byComandaTipo.TeleEntrega <> 0.0R Then
                Impressao_Comprovante_Touch.ImprimirTextoBinario(STR & MontaImpressao_ImpressoraTCPIP_TeleEntrega(byComanda, 0, "0,10,20,21,30,40", True, 0, 0.0R), False)
            Else
                Impressao_Comprovante_Touch.ImprimirTextoBinario(STR & MontaImpressao_ImpressoraTCPIP_VemBuscar(byComanda, 0, "0,10,20,21,30,40", True, 0, 0.0R), False)
            End If

        Next
    End Sub

    ''' <summary>
    ''' For local printers named Bematech or "GRAFICA" it appends a formatted space. For any other
    ''' printer it prefixes ESC ! 0, the ESC/POS select-print-mode command with all mode bits
    ''' cleared.
    ''' </summary>
    Public Function CorrigePrimeiraLinhaPontilhadoElginBematech(ByVal byStr As String) As String
        'Alterado para correção da pontilha da primeira linha para Bematech, conforme também a CI103
        If glImpressora_Local_USB.ToUpper.Contains("BEMATECH") Or glImpressora_Local_USB.ToUpper.Contains("GRAFICA") Then
            byStr += MudaFonte_ESC_POS(" ", True, False, False, False)
        Else
            byStr = Chr(&H1B) & "!" & Chr(0) & byStr
        End If

        Return byStr
    End Function

    ''' <summary>
    ''' Prints every production-sector ticket for a comanda, and does nothing unless
    ''' glImprimirComandaTCPIP is on. byStatus is inserted inside IN (...), so it must be a
    ''' comma-separated list such as "0" or "0,10".
    ''' </summary>
    Public Sub Imprimir_Comanda_Setor_TCPIP(ByVal byComanda As Double, ByVal byComandaTeleEntrega As Double, ByVal byStatus As String, ByVal byComandaVemBuscar As Double, Optional ByVal byTerminal As Double = 0.0R)
        Dim mReg As New Recordset
        Dim STR As String

        If Not glImprimirComandaTCPIP Then Exit Sub

        If byTerminal = 0.0R Then byTerminal = glTerminal

        ' The UNION ALL returns one row per printer and primary sector (SetorComplementar 0) plus
        ' one per printer and secondary sector Setor2 (SetorComplementar 1). The Setor > 0 and
        ' Setor2 > 0 filters drop items with no mapping for this terminal.
        glSQL1 = "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, TouchSetorProduto.Setor, 0 as SetorComplementar "
        glSQL1 = glSQL1 & "from Comanda "
        glSQL1 = glSQL1 & "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & byTerminal & " "
        glSQL1 = glSQL1 & "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "
        glSQL1 = glSQL1 & "where Setor > 0 " & "and Comanda.Comanda = " & byComanda & " and status IN (" & byStatus & ") "
        glSQL1 = glSQL1 & "group by TouchSetorProducao.IP, TouchSetorProducao.Porta, TouchSetorProducao.MarcaModelo, TouchSetorProduto.Setor "

        glSQL1 = glSQL1 & "UNION ALL "

        glSQL1 = glSQL1 & "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, TouchSetorProduto.Setor2 as Setor, 1 as SetorComplementar "
        glSQL1 = glSQL1 & "from Comanda "
        glSQL1 = glSQL1 & "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & byTerminal & " "
        glSQL1 = glSQL1 & "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor2 "
        glSQL1 = glSQL1 & "where Setor2 > 0 " & "and Comanda.Comanda = " & byComanda & " and status IN (" & byStatus & ") "
        glSQL1 = glSQL1 & "group by TouchSetorProducao.IP, TouchSetorProducao.Porta, TouchSetorProducao.MarcaModelo, TouchSetorProduto.Setor2 "
        glSQL1 = glSQL1 & "Order by Setor "

        mReg.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        Do While Not mReg.EOF
            ' Sectors without a printer IP are skipped silently.
            If mReg.Fields("IP") <> "" Then

                Dim bySetorComplementar As Integer

                ' For secondary rows the sector code is passed to the builder as the complementary
                ' sector; primary rows pass 0.
                If mReg.Fields("SetorComplementar") = 1 Then
                    bySetorComplementar = mReg.Fields("Setor")
                Else
                    bySetorComplementar = 0
                End If

                ' Layout priority is delivery, then pickup, then the plain table layout.
                If byComandaTeleEntrega > 0.0R Then
                    STR = MontaImpressao_ImpressoraTCPIP_TeleEntrega(byComandaTeleEntrega, mReg.Fields("Setor"), byStatus, False, bySetorComplementar, byTerminal)
                Else
                    If byComandaVemBuscar > 0.0R Then
                        STR = MontaImpressao_ImpressoraTCPIP_VemBuscar(byComandaVemBuscar, mReg.Fields("Setor"), byStatus, False, bySetorComplementar, byTerminal)
                    Else
                        STR = MontaImpressao_ImpressoraTCPIP(mReg.Fields("MarcaModelo"), byComanda, mReg.Fields("Setor"), byStatus, bySetorComplementar, False, byTerminal)
                    End If
                End If

                Dim byRetorno As String

                byRetorno = Imprimir_TCPIP(mReg.Fields("MarcaModelo"), mReg.Fields("IP"), mReg.Fields("Porta"), STR)

                ' A failed print only shows a message, and the loop goes on with the next sector.
                If byRetorno <> "" Then
                    ExibeMensagem(byRetorno & vbCrLf & "IP: " & mReg.Fields("IP") & ":" & mReg.Fields("Porta") & vbCrLf & "Marca/Modelo: " & mReg.Fields("MarcaModelo") & vbCrLf & "Setor: " & mReg.Fields("Setor"), TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
                Else
                    ' Only a successful primary-sector print with byStatus exactly "0" moves that
                    ' sector's status-0 items to 20 and stamps DataProducaoIni. Calls with "0,10"
                    ' or a secondary-sector print leave status unchanged.
                    If byStatus = "0" And bySetorComplementar = 0 Then
                        glSQL2 = "update Comanda set Status = 20, DataProducaoIni = GetDate() where Controle in ( "
                        glSQL2 = glSQL2 & "select Comanda.Controle "
                        glSQL2 = glSQL2 & "from Comanda "
                        glSQL2 = glSQL2 & "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & byTerminal & " "
                        glSQL2 = glSQL2 & "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "
                        glSQL2 = glSQL2 & "where Comanda.Comanda = " & byComanda & " and Status = 0 and Setor = " & mReg.Fields("Setor") & " ) "
                        Service.ExecuteService(glSQL2, "GERAL", System.Guid.NewGuid, False, True)
                    End If
                End If
            End If

            mReg.MoveNext()
        Loop

    End Sub

    ''' <summary>
    ''' Prints cancellation tickets for items already sent (Enviado &gt; 0): the single item
    ''' byComandaControle when it is positive, otherwise the whole comanda.
    ''' </summary>
    Public Sub Imprimir_Cancelamento_Setor(ByVal byComandaControle As Double, ByVal byComanda As Double)
        Dim mReg As New Recordset
        Dim STR As String

        glSQL1 = "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, TouchSetorProduto.Setor "
        glSQL1 = glSQL1 & "from Comanda "
        glSQL1 = glSQL1 & "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & glTerminal & " "
        glSQL1 = glSQL1 & "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "
        glSQL1 = glSQL1 & "where Setor > 0 and Comanda.Enviado > 0 "

        'if para retirar o cancelamento total do setor
        If byComandaControle > 0.0R Then
            glSQL1 = glSQL1 & "and Comanda.Controle = " & byComandaControle & " "
        Else
            glSQL1 = glSQL1 & "and Comanda.Comanda = " & byComanda & " "
        End If
        glSQL1 = glSQL1 & "group by TouchSetorProducao.IP, TouchSetorProducao.Porta, TouchSetorProducao.MarcaModelo, TouchSetorProduto.Setor "
        glSQL1 = glSQL1 & "Order by Setor "

        mReg.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        Do While Not mReg.EOF
            If mReg.Fields("IP") <> "" Then
                ' Status 200 is written before the job is built with status "200", so the builder
                ' finds the cancelled items. The update runs once per sector row and even when
                ' TCP/IP printing is off.
                glSQL2 = "UPDATE COMANDA SET STATUS = 200 "
                'if para retirar o cancelamento total do setor
                glSQL2 = glSQL2 & "WHERE COMANDA = " & byComanda & " "
                If byComandaControle > 0.0R Then
                    glSQL2 = glSQL2 & "AND CONTROLE = " & byComandaControle
                End If
                Service.ExecuteService(glSQL2, "GERAL", System.Guid.NewGuid, False, True)
                STR = MontaImpressao_ImpressoraTCPIP(mReg.Fields("MarcaModelo"), byComanda, mReg.Fields("Setor"), "200", 0, True, 0.0R)

                If glImprimirComandaTCPIP Then
                    Dim byRetorno As String = Imprimir_TCPIP(mReg.Fields("MarcaModelo"), mReg.Fields("IP"), mReg.Fields("Porta"), STR)

                    If byRetorno <> "" Then
                        ExibeMensagem(byRetorno & vbCrLf & "IP: " & mReg.Fields("IP") & ":" & mReg.Fields("Porta") & vbCrLf & "Marca/Modelo: " & mReg.Fields("MarcaModelo") & vbCrLf & "Setor: " & mReg.Fields("Setor"), TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
                    End If
                End If

            End If

            mReg.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Prints byQtdeComandas numbered tickets, byVias copies each, on the first ticket-printer
    ''' sector assigned to this terminal. Other matching rows are ignored. A configured sector with
    ''' an empty IP prints nothing and shows no message.
    ''' </summary>
    Public Sub Imprimir_Sequencia_Comandas(ByVal byQtdeComandas As Integer, ByVal byLayout As String, ByVal byVias As Integer)
        Dim mReg As New Recordset
        Dim STR As String = ""

        glSQL1 = "select isnull(IP, '') as IP, isnull(Porta, 0) as Porta, isnull(MarcaModelo, '') as MarcaModelo, Codigo as Setor "
        glSQL1 = glSQL1 & "from TouchSetorProducao "
        glSQL1 = glSQL1 & "where ImpressoraTicket <> 0 and TerminalTicket = " & glTerminal & " "

        mReg.OpenService(glSQL1, "TouchSetorProducao", "GERAL", False, True, 0)

        If Not mReg.EOF Then

            mReg.MoveFirst()

            If mReg.Fields("IP") <> "" Then

                For i As Integer = 1 To byQtdeComandas
                    Dim byImpressao As String = ""

                    ' The layout is rebuilt for each ticket but reused for all its copies, so the
                    ' copies of one ticket are identical.
                    byImpressao = MontaImpressao_ImpressoraTCPIP_TICKET(mReg.Fields("MarcaModelo"), byLayout)

                    For c As Integer = 1 To byVias
                        If glImprimirComandaTCPIP Then
                            STR = Imprimir_TCPIP(mReg.Fields("MarcaModelo"), mReg.Fields("IP"), mReg.Fields("Porta"), byImpressao)

                            If STR <> "" Then
                                ExibeMensagem(STR & vbCrLf & "IP: " & mReg.Fields("IP") & ":" & mReg.Fields("Porta") & vbCrLf & "Marca/Modelo: " & mReg.Fields("MarcaModelo") & vbCrLf & "Setor: " & mReg.Fields("Setor"), TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)

                            End If

                        End If
                    Next
                Next

            End If


        Else
            ExibeMensagem("Operador não tem (Setor)Impressora de ticket configurada!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If

    End Sub


#End Region

    ''' <summary>
    ''' Prefixes ESC ! 0, the same print-mode reset CorrigePrimeiraLinhaPontilhadoElginBematech adds
    ''' for printers other than Bematech and "GRAFICA".
    ''' </summary>
    Public Function AcrescentarFechamentoComando(bySTR As String) As String
        Return Chr(27) & "!" & Chr(0) & bySTR
    End Function
End Module
