Imports CentralCompumate.Net

Partial Module Module3

#Region "Metodo de impressão quando é via TCPIP e impresso onde se encontra o software"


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

        ' 0 means the current terminal.
        If byTerminal = 0 Then
            byTerminal = glTerminal
        End If

        glSQL1 = "" &
           "select isnull(TouchSetorProducao.IP, '') as IP, isnull(TouchSetorProducao.Porta, 0) as Porta, isnull(TouchSetorProducao.MarcaModelo, '') as MarcaModelo, Codigo as Setor "

        glSQL1 &= "" &
            "from TouchSetorProducao "

        ' The conference check always goes to the general printer sector, not to the product
        ' sectors.
        glSQL1 &= "" &
                "where Codigo = " & glImpressoraGeral

        rst.OpenService(glSQL1, "TouchSetorProducao", "GERAL", False, True, 0)

        If Not rst.EOF Then

            ' An empty IP, including a null turned into '' by the query, prints nothing and shows
            ' no message.
            If rst.Fields("IP") <> "" Then

                Dim MsgImpressao As String
                Dim StrImpressao As String
                Dim numseq As Integer
                Dim nSetorEtiqueta As Integer

                ' The delivery number wins; the pickup number is used only when the delivery
                ' number is 0.
                If byComandaTeleEntrega <> 0 Then
                    StrImpressao = MontaImpressao_ImpressoraTCPIP_TeleEntrega(byComandaTeleEntrega, Nothing, "0,10,20,21,30,40", True, 0, 0)
                Else
                    StrImpressao = MontaImpressao_ImpressoraTCPIP_VemBuscar(byComandaVemBuscar, Nothing, "0,10,20,21,30,40", True, 0, 0)
                End If

                If glImprimirQRCodeNaConferencia Or glImprimirBarcodeNaConferencia Then
                    StrImpressao = AcrescentarFechamentoComando(StrImpressao)
                    ' The barcode or QR code is put in front of the check after the closing
                    ' command has been added to the body, and it is always built from the delivery
                    ' number, even when printing a pickup check.
                    StrImpressao = Print_BARCODE_1D_2D(byComandaTeleEntrega, glImprimirBarcodeNaConferencia, glImprimirQRCodeNaConferencia, rst.Fields("MarcaModelo")) & StrImpressao
                    'Uso esta linha pois qdo coexistir a impressão de um qrcode junto à uma linha pontilhada, haverá desalinhamento
                    StrImpressao = CorrigePrimeiraLinhaPontilhadoElginBematech(StrImpressao)

                End If

                ' If no copies are configured (0 or less), the loop below sends nothing; byUmaVia
                ' forces exactly one copy.
                Dim byNumeroVias As Integer = glViasConferenciaTeleEntregaVemBuscar

                If byUmaVia Then
                    byNumeroVias = 1
                End If

                ' The same string, built once, is sent for every copy. A failed copy shows its
                ' message and the loop goes on.
                For ViaImpressao = 1 To byNumeroVias

                    If glImprimirComandaTCPIP Then
                        MsgImpressao = Imprimir_TCPIP(rst.Fields("MarcaModelo"), rst.Fields("IP"), rst.Fields("Porta"), StrImpressao)

                        If MsgImpressao <> "" Then
                            ExibeMensagem(MsgImpressao & Chr(13) & Chr(10) & "IP: " & rst.Fields("IP") & ":" & rst.Fields("Porta") & Chr(13) & Chr(10) _
                                          & "Marca/Modelo: " & rst.Fields("MarcaModelo") & Chr(13) & Chr(10) _
                                          & "Setor: " & rst.Fields("Setor"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                        End If
                    End If

                Next

            End If

        End If


    End Sub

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

        ' Left joins mean a product with no sector on this terminal still returns a row, but with
        ' an empty IP, so nothing is printed.
        glSQL1 &= "" &
            "Left Join TouchSetorProduto on TouchSetorProduto.Produto = Comanda.Produto and TouchSetorProduto.Terminal = " & glTerminal

        glSQL1 &= "" &
            "Left Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchSetorProduto.Setor "

        glSQL1 &= "" &
            "where  Comanda.Controle = " & byComandaControle

        rst.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)

        ' Only the first row of the result is used.
        If Not rst.EOF Then

            If rst.Fields("IP") <> "" Then

                If glImprimirComandaTCPIP Then

                    StrImpressao = MontaImpressao_Item_Comanda(byComandaControle, rst.Fields("Setor"))

                    MsgImpressao = Imprimir_TCPIP(rst.Fields("MarcaModelo"), rst.Fields("IP"), rst.Fields("Porta"), StrImpressao)

                    If MsgImpressao <> "" Then
                        ExibeMensagem(MsgImpressao & Chr(13) & Chr(10) & "IP: " & rst.Fields("IP") & ":" & rst.Fields("Porta") & Chr(13) & Chr(10) _
                                      & "Marca/Modelo: " & rst.Fields("MarcaModelo") & Chr(13) & Chr(10) _
                                      & "Setor: " & rst.Fields("Setor"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                    End If

                End If

            End If

        End If

    End Sub

#End Region

#Region "Impressao TCPIP itens de comanda ESC_POS"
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
            StrImpressao &= vbCrLf
        Next

        'Imprime Logotipo 
        If glCaminhoLogo <> "" Then

            ' This is a literal marker on its own line, added only when a logo path is set.
            StrImpressao &= "{([LOGOTIPO])}" & vbCrLf

        End If


        'Montagem do cabecalho
        StrImpressao &= MontaCabecalhoImpressaoTCPIP_TICKET(RetornaProximaComanda)
        StrImpressao &= byLayout

        'Montagem do rodape

        StrImpressao &= StrDup(48, "-") & vbCrLf

        StrImpressao &= MontaRodapeImpressaoTCPIP(Now, Nothing, Nothing)

        StrImpressao &= vbCrLf & vbCrLf

        Return StrImpressao

    End Function
    Public Function MontaCabecalhoImpressaoTCPIP_TICKET(ByVal byComanda As Double) As String
        Dim StrImpressao As String

        StrImpressao = ""
        ' Centred in 24 columns, half the width of the 48-character rule below.
        StrImpressao &= MudaFonte_ESC_POS(CentralizarTexto("COMANDA: " & byComanda, 24, False), True, True, True, False) & vbCrLf

        StrImpressao &= StrDup(48, "-") & vbCrLf

        Return StrImpressao
    End Function


#End Region

    ''' <summary>
    ''' Height and Width are Short, so each is limited to 32767 dots.
    ''' </summary>
    Private Class BitMapData
        Public Dots As BitArray
        Public Height As Short
        Public Width As Short
    End Class

    ''' <summary>
    ''' The values 0 to 3 are fixed; Both = 3 means above and below.
    ''' </summary>
    Public Enum Barcode_Code_Position As Integer
        NotPrint = 0
        AbovBarcode = 1
        BelowBarcode = 2
        Both = 3
    End Enum

End Module
