Module Module1
    Public glCommander As New Commander
    Public glUsuario As String = ""

    ' The VB6 key codes the forms still compare with.
    Public Const vbKeyF2 As Integer = Keys.F2
    Public Const vbKeyF5 As Integer = Keys.F5

#Region "Globais"

    ' Text of the last queries built.
    Public glSQL1 As String = ""
    Public glSQL2 As String = ""
    Public glSQL3 As String = ""

    ' Company row and this terminal: Inicia.
    Public glTblEmpresa As New Recordset
    Public glUF As String = ""
    Public glTerminal As Integer = 1
    Public glScreenWidth As Integer
    Public glScreenHeight As Integer
    Public glTouchTerminalUtilizarTecladoVirtual As Boolean
    Public glTouchTerminalLimiteInferiorComandaInicial As String = ""
    Public glAutoPesoConfigFilial As Integer
    Public glAutoPesoConfigProdutosComanda As String = ""
    Public glAutoPesoConfigPortaSerialBalanca As String = ""
    Public glAutoPesoConfigSolicitarNumeroComanda As Integer
    Public glAutoPesoConfigImprimirComanda As Integer
    Public glAutoPesoConfigImprimirComandaCodigo As Integer

    ' Back-office settings of this terminal: CarregaConfiguracaoRetaguarda.
    Public glTelaInicial As Integer
    Public glMostrarBarraTarefasWindows As Boolean
    Public glCategoriaIconeBase64 As Integer
    Public glUtilizarImagensProcessadas As Boolean
    Public glTelaFundoBrancoTeleEntrega As Boolean
    Public glTelaFundoBrancoVemBuscar As Boolean
    Public glTempoTimerComandas As Integer
    Public glPARARTempoTimerComandas As Boolean
    Public glSetor As Integer
    Public glListaPreco As Integer = 1
    Public glAutoPeso As Boolean
    Public glExigirSenha As Boolean
    Public glClienteObrigatorio As Boolean
    Public glMesaObrigatorio As Boolean
    Public glMesaObrigatorioNoFechamento As Boolean
    Public glMostrarEstoqueDiario As Boolean
    Public glUsarTeleEntregaSimplificado As Boolean
    Public glUtilizarLayoutSabor As Boolean
    Public glUtilizarPeso As Boolean
    Public glUtilizarProdutoComAreas As Boolean
    Public glUtilizarTabelaListaPrecoProcessada As Boolean
    Public glInformarClienteObsNoFechamento As Boolean
    Public glImprimirSiteAutomatico As Boolean
    Public glPesoEmGramas As Boolean
    Public glMaxAdicionarObs As String = ""
    Public glMaxRemoverObs As String = ""
    Public glECFArredonda As String = ""
    Public glDigitosBalanca As String = ""
    Public glTempoMedioProducao As Integer
    Public glImprimirAdicionaisNegrito As Boolean
    Public glImprimirAdicionaisNovaLinha As Boolean
    Public glImprimirBarcodeNaConferencia As Boolean
    Public glImprimirCancelamentos As Boolean
    Public glImprimirClienteTeleEntregaNoSetor As Boolean
    Public glImprimirComandaTCPIP As Boolean
    Public glImprimirComandaTCPIPItemAItem As Boolean
    Public glImprimirDataHoraEntrega As Boolean
    Public glImprimirDocumentoClienteConferencia As Boolean
    Public glImprimirItensComDuplaAltura As Boolean
    Public glImprimirItensComDuplaLargura As Boolean
    Public glImprimirItensNegrito As Boolean
    Public glImprimirOBSTeleEntregaNoSetor As Boolean
    Public glImprimirObsNegrito As Boolean
    Public glImprimirPontilhadoEntreItens As Boolean
    Public glImprimirQRCodeNaConferencia As Boolean
    Public glImprimirSequencialDia As Boolean
    Public glImprimirTipoEntregaTeleEntregaNoSetor As Boolean
    Public glImprimirTituloCabecalhoTCPIP As Boolean
    Public glImprimirUtensiliosJuntoItensSetor As Boolean
    Public glImprimirValorTeleEntregaSetor As Boolean
    Public glImprimirValoresETotais As Boolean
    Public glAvancarCabecalhoLinhas As Integer
    Public glAvancarRodapeLinhas As Integer
    Public glViasConferenciaTeleEntregaVemBuscar As Integer
    Public glImpressoraGeral As Integer
    Public glCaminhoLogo As String = ""
    Public glObservacaoFixaConferencia As String = ""
    Public glAbrirWhatsAposAlterarStatusDelivery As Boolean
    Public glChavePixEnvioMensagemWhats As String = ""
    Public glDeliveryLinkSite As String = ""

    ' Shared default entries: CarregaConfiguracaoEntradaPadrao.
    Public glListaPesquisaLikeAtivo As Boolean
    Public glTerminalPDVCondicaoPGTOAdiantamento As String = ""
    Public glTerminalPDVOcultarObservacaoCliente As Boolean
    Public glTerminalPDVValorLimiteCredito As String = ""

    ' State of the session and of the open screens.
    Public glVendedor As Integer
    Public glOperadorOculto As Integer
    Public glOperadorValidado As Boolean
    Public glCodigoOperadorValidado As String = ""
    Public glCliente As Double
    Public glMenorIdade As Boolean
    Public glMesaItens As Integer
    Public glDataEntregar As String = ""
    Public glHoraEntregar As String = ""
    Public glHora As Integer
    Public glMinuto As Integer
    Public glTurno As Integer
    Public glAmbiente As Integer
    Public glErroFecharTela As Boolean
    Public glAtualizarPeso As Boolean
    Public glTeleEntregaVoltarSemFinalizar As Boolean
    Public glUtensiliosVoltarSemFinalizar As Boolean
    Public glListUtensilioSetor As New List(Of Classes.UtensilioSetor)
    Public glFontStrokeThikness As Double
    Public glPrinter As String = ""
    Public glImpressora_Local_USB As String = ""
    Public glFonteSizeImpressaoComandaBalanca As Short
    Public glTimeOut As Integer
    Public glPortaSerialBalanca As String = ""
    Public glPesoAnt As Decimal
    Public glPesoBalanca As Decimal
    Public glBalancaEstavelComPesoPositivo As Boolean

    Public pbComanda As Double
    Public pbComandaTeleEntrega As Double
    Public pbComandaVemBuscar As Double
    Public pbMesa As Integer
    Public pbClienteComandaTeleEntregaVemBuscar As Double
    Public pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar As Double
    Public pbNomeVemBuscarTeleEntrega As String = ""
    Public pbValorProdutoBalanca As Double

#End Region

    ''' <summary>True when another copy of this program is already running.</summary>
    Public Function PrevInstance() As Boolean
        Return Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1
    End Function

    ''' <summary>Ends the other running copies of this program.</summary>
    Public Sub KillProcessTouchTerminalVenda()
        Dim lAtual As Process = Process.GetCurrentProcess
        For Each lProcesso As Process In Process.GetProcessesByName(lAtual.ProcessName)
            If lProcesso.Id <> lAtual.Id Then lProcesso.Kill()
        Next
    End Sub

    ''' <summary>True when a program of that name is running.</summary>
    Public Function VerificaAplicativoAberto(byNome As String) As Boolean
        Return Process.GetProcessesByName(byNome).Length > 0
    End Function

    ''' <summary>byQtde line breaks.</summary>
    Public Function CrLf(byQtde As Integer) As String
        Dim lTexto As String = ""
        For i As Integer = 1 To byQtde
            lTexto &= vbCrLf
        Next
        Return lTexto
    End Function

    ''' <summary>Moves the focus to the previous control of the active form.</summary>
    Public Sub SetPosUp()
        Dim lForm As Form = Form.ActiveForm
        If lForm IsNot Nothing Then lForm.SelectNextControl(lForm.ActiveControl, False, True, True, True)
    End Sub

    ''' <summary>Moves the focus to the next control of the active form.</summary>
    Public Sub SetPosDown()
        Dim lForm As Form = Form.ActiveForm
        If lForm IsNot Nothing Then lForm.SelectNextControl(lForm.ActiveControl, True, True, True, True)
    End Sub

    ''' <summary>Shows byMensagem with the buttons of byTipo and the icon of byIcone; True when confirmed.</summary>
    Public Function ExibeMensagem(byMensagem As String, byTipo As DialogTypes.TipoMensagemMSGBOX, byIcone As DialogTypes.TipoMensagemIconeMSGBOX) As Boolean
        Dim lMensagem As New DialogTypes With {.pbMensagemMSGBOX = byMensagem, .pbTipoMensagemMSGBOX = byTipo, .pbTipoMensagemIconeMSGBOX = byIcone}
        Return lMensagem.ShowDialog
    End Function

#Region "Configurações"

    ' Key/value rows of TouchTerminalConfig for this terminal, and of DeliveryConfig.
    Private fConfiguracao As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>A setting of this machine, kept in the registry under the program's name.</summary>
    Private Function ConfiguracaoTerminal(byChave As String, Optional byPadrao As String = "") As String
        Return GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", byChave, byPadrao)
    End Function

    ''' <summary>The Dado of a back-office setting, or "" when it has no row.</summary>
    Private Function Configuracao(byChave As String) As String
        Dim lDado As String = Nothing
        If Not fConfiguracao.TryGetValue(byChave, lDado) Then lDado = ""
        Return lDado
    End Function

    ''' <summary>
    ''' byValor written into SQL by its TP: text quoted with each ' doubled; a number in invariant
    ''' form, or an expression such as @Controle as it is.
    ''' </summary>
    Public Function ValorSQL(byValor As Object, byTipo As Recordset.TP) As String
        If byValor Is Nothing OrElse IsDBNull(byValor) Then Return "NULL"
        If byTipo = Recordset.TP.Texto Then Return "'" & CStr(byValor).Replace("'", "''") & "'"
        If TypeOf byValor Is Boolean Then Return If(CBool(byValor), "1", "0")
        If IsNumeric(byValor) Then Return CDec(byValor).ToString(Globalization.CultureInfo.InvariantCulture)
        If TypeOf byValor Is String AndAlso Trim(byValor) <> "" Then Return CStr(byValor)
        Return "0"
    End Function

    ''' <summary>
    ''' Reads this terminal's settings from the registry (its number, keyboard, auto-weigh), the
    ''' screen size and the company row.
    ''' </summary>
    Public Sub Inicia()
        glTerminal = glCommander.ValNull(ConfiguracaoTerminal("TouchTerminalVendaTerminal"), 1)
        glTouchTerminalUtilizarTecladoVirtual = ConfiguracaoTerminal("TouchTerminalUtilizarTecladoVirtual") = "1"
        glTouchTerminalLimiteInferiorComandaInicial = ConfiguracaoTerminal("TouchTerminalLimiteInferiorComandaInicial")
        glAutoPesoConfigFilial = glCommander.ValNull(ConfiguracaoTerminal("AutoPesoConfigFilial"), "**")
        glAutoPesoConfigProdutosComanda = ConfiguracaoTerminal("AutoPesoConfigProdutosComanda")
        glAutoPesoConfigPortaSerialBalanca = ConfiguracaoTerminal("AutoPesoConfigPortaSerialBalanca")
        glAutoPesoConfigSolicitarNumeroComanda = glCommander.ValNull(ConfiguracaoTerminal("AutoPesoConfigSolicitarNumeroComanda"), "**")
        glAutoPesoConfigImprimirComanda = glCommander.ValNull(ConfiguracaoTerminal("AutoPesoConfigImprimirComanda"), "**")
        glAutoPesoConfigImprimirComandaCodigo = glCommander.ValNull(ConfiguracaoTerminal("AutoPesoConfigImprimirComandaCodigo"), "**")

        glScreenWidth = Screen.PrimaryScreen.Bounds.Width
        glScreenHeight = Screen.PrimaryScreen.Bounds.Height

        glTblEmpresa.OpenService("SELECT * FROM Empresa", "Empresa", "GERAL")
        If Not glTblEmpresa.EOF Then glUF = glCommander.ValNull(glTblEmpresa.Fields("UF"), "")
    End Sub

    ''' <summary>
    ''' Loads the back-office settings of this terminal: the rows (Chave, Dado) of TouchTerminalConfig
    ''' with Terminal = glTerminal, and the delivery settings of DeliveryConfig. Flags are "1" when on;
    ''' a setting with no row keeps its default.
    ''' </summary>
    Public Sub CarregaConfiguracaoRetaguarda()
        Dim lRs As New Recordset

        fConfiguracao.Clear()
        lRs.OpenService("SELECT Chave, Dado FROM TouchTerminalConfig WHERE Terminal = " & ValorSQL(glTerminal, Recordset.TP.Numerico), "TouchTerminalConfig", "GERAL")
        While Not lRs.EOF
            fConfiguracao(lRs.Fields("Chave")) = glCommander.ValNull(lRs.Fields("Dado"), "")
            lRs.MoveNext()
        End While
        lRs.OpenService("SELECT Chave, Dado FROM DeliveryConfig", "DeliveryConfig", "GERAL")
        While Not lRs.EOF
            fConfiguracao(lRs.Fields("Chave")) = glCommander.ValNull(lRs.Fields("Dado"), "")
            lRs.MoveNext()
        End While

        glTelaInicial = glCommander.ValNull(Configuracao("TelaInicial"), "**")
        glMostrarBarraTarefasWindows = Configuracao("MostrarBarraTarefasWindows") = "1"
        glCategoriaIconeBase64 = glCommander.ValNull(Configuracao("CategoriaIconeBase64"), "**")
        glUtilizarImagensProcessadas = Configuracao("UtilizarImagensProcessadas") = "1"
        glTelaFundoBrancoTeleEntrega = Configuracao("TelaFundoBrancoTeleEntrega") = "1"
        glTelaFundoBrancoVemBuscar = Configuracao("TelaFundoBrancoVemBuscar") = "1"
        glTempoTimerComandas = glCommander.ValNull(Configuracao("TempoTimerComandas"), "**")
        glPARARTempoTimerComandas = Configuracao("PARARTempoTimerComandas") = "1"
        glSetor = glCommander.ValNull(Configuracao("Setor"), "**")
        glAutoPeso = Configuracao("AutoPeso") = "1"
        glExigirSenha = Configuracao("ExigirSenha") = "1"
        glClienteObrigatorio = Configuracao("ClienteObrigatorio") = "1"
        glMesaObrigatorio = Configuracao("MesaObrigatorio") = "1"
        glMesaObrigatorioNoFechamento = Configuracao("MesaObrigatorioNoFechamento") = "1"
        glMostrarEstoqueDiario = Configuracao("MostrarEstoqueDiario") = "1"
        glUsarTeleEntregaSimplificado = Configuracao("UsarTeleEntregaSimplificado") = "1"
        glUtilizarLayoutSabor = Configuracao("UtilizarLayoutSabor") = "1"
        glUtilizarPeso = Configuracao("UtilizarPeso") = "1"
        glUtilizarProdutoComAreas = Configuracao("UtilizarProdutoComAreas") = "1"
        glUtilizarTabelaListaPrecoProcessada = Configuracao("UtilizarTabelaListaPrecoProcessada") = "1"
        glInformarClienteObsNoFechamento = Configuracao("InformarClienteObsNoFechamento") = "1"
        glImprimirSiteAutomatico = Configuracao("ImprimirSiteAutomatico") = "1"
        glPesoEmGramas = Configuracao("PesoEmGramas") = "1"
        glMaxAdicionarObs = Configuracao("MaxAdicionarObs")
        glMaxRemoverObs = Configuracao("MaxRemoverObs")
        glECFArredonda = Configuracao("ECFArredonda")
        glDigitosBalanca = Configuracao("DigitosBalanca")
        glTempoMedioProducao = glCommander.ValNull(Configuracao("TempoMedioProducao"), "**")

        glImprimirAdicionaisNegrito = Configuracao("ImprimirAdicionaisNegrito") = "1"
        glImprimirAdicionaisNovaLinha = Configuracao("ImprimirAdicionaisNovaLinha") = "1"
        glImprimirBarcodeNaConferencia = Configuracao("ImprimirBarcodeNaConferencia") = "1"
        glImprimirCancelamentos = Configuracao("ImprimirCancelamentos") = "1"
        glImprimirClienteTeleEntregaNoSetor = Configuracao("ImprimirClienteTeleEntregaNoSetor") = "1"
        glImprimirComandaTCPIP = Configuracao("ImprimirComandaTCPIP") = "1"
        glImprimirComandaTCPIPItemAItem = Configuracao("ImprimirComandaTCPIPItemAItem") = "1"
        glImprimirDataHoraEntrega = Configuracao("ImprimirDataHoraEntrega") = "1"
        glImprimirDocumentoClienteConferencia = Configuracao("ImprimirDocumentoClienteConferencia") = "1"
        glImprimirItensComDuplaAltura = Configuracao("ImprimirItensComDuplaAltura") = "1"
        glImprimirItensComDuplaLargura = Configuracao("ImprimirItensComDuplaLargura") = "1"
        glImprimirItensNegrito = Configuracao("ImprimirItensNegrito") = "1"
        glImprimirOBSTeleEntregaNoSetor = Configuracao("ImprimirOBSTeleEntregaNoSetor") = "1"
        glImprimirObsNegrito = Configuracao("ImprimirObsNegrito") = "1"
        glImprimirPontilhadoEntreItens = Configuracao("ImprimirPontilhadoEntreItens") = "1"
        glImprimirQRCodeNaConferencia = Configuracao("ImprimirQRCodeNaConferencia") = "1"
        glImprimirSequencialDia = Configuracao("ImprimirSequencialDia") = "1"
        glImprimirTipoEntregaTeleEntregaNoSetor = Configuracao("ImprimirTipoEntregaTeleEntregaNoSetor") = "1"
        glImprimirTituloCabecalhoTCPIP = Configuracao("ImprimirTituloCabecalhoTCPIP") = "1"
        glImprimirUtensiliosJuntoItensSetor = Configuracao("ImprimirUtensiliosJuntoItensSetor") = "1"
        glImprimirValorTeleEntregaSetor = Configuracao("ImprimirValorTeleEntregaSetor") = "1"
        glImprimirValoresETotais = Configuracao("ImprimirValoresETotais") = "1"
        glAvancarCabecalhoLinhas = glCommander.ValNull(Configuracao("AvancarCabecalhoLinhas"), "**")
        glAvancarRodapeLinhas = glCommander.ValNull(Configuracao("AvancarRodapeLinhas"), "**")
        glViasConferenciaTeleEntregaVemBuscar = glCommander.ValNull(Configuracao("ViasConferenciaTeleEntregaVemBuscar"), "**")
        glImpressoraGeral = glCommander.ValNull(Configuracao("ImpressoraGeral"), "**")
        glCaminhoLogo = Configuracao("CaminhoLogo")
        glObservacaoFixaConferencia = Configuracao("ObservacaoFixaConferencia")

        glAbrirWhatsAposAlterarStatusDelivery = Configuracao("DeliveryAbrirWhatsAposAlterarStatus") = "1"
        glChavePixEnvioMensagemWhats = Configuracao("DeliveryChavePixEnvioMensagemWhats")
        glDeliveryLinkSite = Configuracao("DeliveryLinkSite")

        Carrega_glListaPreco(glTerminal)
    End Sub

    ''' <summary>The price list of byTerminal: its ListaPreco row in TouchTerminalConfig, else list 1.</summary>
    Public Sub Carrega_glListaPreco(byTerminal As Integer)
        Dim lRs As New Recordset

        glListaPreco = 1
        lRs.OpenService("SELECT Dado FROM TouchTerminalConfig WHERE Chave = 'ListaPreco' AND Terminal = " & ValorSQL(byTerminal, Recordset.TP.Numerico), "TouchTerminalConfig", "GERAL")
        If Not lRs.EOF Then glListaPreco = glCommander.ValNull(lRs.Fields("Dado"), 1)
    End Sub

    ''' <summary>
    ''' Fills the processed price table ComandaListaPreco of this operator and price list with
    ''' today's prices of TabelaListaPreco.
    ''' </summary>
    Public Sub Atualiza_Precos()
        ExecuteService(Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente(), "GERAL", Guid.NewGuid)
    End Sub

    ''' <summary>Loads the shared default entries (EntradaPadrao) the screens use.</summary>
    Public Sub CarregaConfiguracaoEntradaPadrao()
        glListaPesquisaLikeAtivo = PegaEntradaPadraoService("ListaPesquisaLikeAtivo") = "1"
        glTerminalPDVCondicaoPGTOAdiantamento = PegaEntradaPadraoService("TerminalPDVCondicaoPGTOAdiantamento")
        glTerminalPDVOcultarObservacaoCliente = PegaEntradaPadraoService("TerminalPDVOcultarObservacaoCliente") = "1"
        glTerminalPDVValorLimiteCredito = PegaEntradaPadraoService("TerminalPDVValorLimiteCredito")
    End Sub

    ''' <summary>The Dado of byChave in EntradaPadrao, or "" when it has none.</summary>
    Public Function PegaEntradaPadraoService(byChave As String) As String
        Dim lRs As New Recordset

        lRs.OpenService("SELECT Dado FROM EntradaPadrao WHERE Chave = " & ValorSQL(byChave, Recordset.TP.Texto), "EntradaPadrao", "GERAL")
        If lRs.EOF Then Return ""
        Return glCommander.ValNull(lRs.Fields("Dado"), "")
    End Function

    ''' <summary>Keeps byDado as the Dado of byChave in EntradaPadrao.</summary>
    Public Sub GravaEntradaPadraoService(byChave As String, byDado As String)
        Dim lRs As New Recordset
        Dim lDado As New Recordset

        lDado.Add("Dado", byDado, Recordset.TP.Texto)
        lRs.OpenService("SELECT Chave FROM EntradaPadrao WHERE Chave = " & ValorSQL(byChave, Recordset.TP.Texto), "EntradaPadrao", "GERAL")
        If lRs.EOF Then
            lDado.Add("Chave", byChave, Recordset.TP.Texto)
            ExecuteService("INSERT INTO EntradaPadrao " & lDado.Insert(), "GERAL", Guid.NewGuid)
        Else
            ExecuteService("UPDATE EntradaPadrao " & lDado.Update() & " WHERE Chave = " & ValorSQL(byChave, Recordset.TP.Texto), "GERAL", Guid.NewGuid)
        End If
    End Sub

#End Region

#Region "Permissões"

    ''' <summary>
    ''' True when the logged operator may cancel items (and, through this same right, open the
    ''' settings and confirm or refuse website orders): character 30 of Operador.PERMITIR, or
    ''' character 6 where PERMITIR is shorter, as FrmSenha checks "CANCELAR ITEM".
    ''' </summary>
    Public Function OperadorPodeExcluirItem() As Boolean
        Dim lRs As New Recordset
        Dim lPermitir As String

        lRs.OpenService("SELECT PERMITIR FROM Operador WHERE Codigo = " & ValorSQL(glCommander.Operador, Recordset.TP.Numerico), "Operador", "GERAL")
        If lRs.EOF Then Return False
        lPermitir = glCommander.ValNull(lRs.Fields("PERMITIR"), "")
        If Mid(lPermitir, 30, 1) = "" Then Return Mid(lPermitir, 6, 1) = "1"
        Return Mid(lPermitir, 30, 1) <> "0"
    End Function

#End Region

#Region "Cliente, tele-entrega e vem buscar"

    ' The customer form open for a delivery or pickup order, and its shortcut list (F1).
    Public frmClienteClasse As FrmCliente
    Public frmTeclasAtalhoClasse As FrmTeclasAtalho

    ''' <summary>
    ''' The next number for a delivery or pickup comanda: one above the highest number any comanda,
    ''' open or closed, or any delivery or pickup order has used; 0 when it cannot be read.
    ''' </summary>
    Public Function BuscaProximaComandaTeleEntrega() As Double
        Dim lRs As New Recordset

        lRs.OpenService("SELECT MAX(Numero) AS Ultima FROM (" &
                        "SELECT MAX(Comanda) AS Numero FROM Comanda " &
                        "UNION ALL SELECT MAX(Comanda) FROM ComandaHistorico " &
                        "UNION ALL SELECT MAX(ComandaTeleEntrega) FROM ComandaTeleEntrega " &
                        "UNION ALL SELECT MAX(ComandaVemBuscar) FROM ComandaVemBuscar) Numeros", "Comanda", "GERAL")
        If lRs.EOF Then Return 0
        Return glCommander.ValNull(lRs.Fields("Ultima"), "**") + 1
    End Function

    ''' <summary>
    ''' Writes the row of the open delivery (pbComandaTeleEntrega) or pickup (pbComandaVemBuscar)
    ''' order from what FrmCliente or TeleEntrega/VemBuscar set: the customer, the name, the delivery
    ''' address and the date and time to deliver. An order that has its row already keeps it. The
    ''' closing calls it before DeliveryOrderWindow, which reads and completes the row.
    ''' </summary>
    Public Sub GravaComandaTeleEntregaVemBuscar()
        Dim lTabela As String = If(pbComandaTeleEntrega > 0, "ComandaTeleEntrega", "ComandaVemBuscar")
        Dim lComanda As Double = If(pbComandaTeleEntrega > 0, pbComandaTeleEntrega, pbComandaVemBuscar)
        Dim lRs As New Recordset

        If lComanda <= 0 Then Exit Sub
        lRs.OpenService("SELECT Controle FROM " & lTabela & " WHERE " & lTabela & " = " & ValorSQL(lComanda, Recordset.TP.Numerico), lTabela, "GERAL")
        If Not lRs.EOF Then Exit Sub

        lRs.Add("Controle", "@Controle", Recordset.TP.Numerico)
        lRs.Add(lTabela, lComanda, Recordset.TP.Numerico)
        lRs.Add("Cliente", pbClienteComandaTeleEntregaVemBuscar, Recordset.TP.Numerico)
        lRs.Add("Nome", pbNomeVemBuscarTeleEntrega, Recordset.TP.Texto)
        If pbComandaTeleEntrega > 0 Then lRs.Add("Endereco", pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar, Recordset.TP.Numerico)
        lRs.Add("DataEntregar", CDate(glDataEntregar & " " & glHoraEntregar), Recordset.TP.DataEHora)
        glCommander.AtribuirDataOperador(lRs)
        ExecuteServiceID("INSERT INTO " & lTabela & " " & lRs.Insert(), "GERAL", Guid.NewGuid, False, True)
    End Sub

    ''' <summary>
    ''' Checks the check digits of a CNPJ (byTipo 0) or a CPF (byTipo 1), given with or without its
    ''' punctuation. A document with no digits (not given) passes; a wrong one is told and refused.
    ''' </summary>
    Public Function VerificaCGC_CPF(byTipo As Integer, byDocumento As String) As Boolean
        Dim lDigitos As String = glCommander.SoNumeros(byDocumento, "")
        Dim lTamanho As Integer = If(byTipo = 0, 14, 11)
        Dim lValido As Boolean

        If lDigitos = "" Then Return True

        ' All digits equal (000.000.000-00 ...) pass the sums but are no document.
        If lDigitos.Length = lTamanho AndAlso lDigitos.Distinct.Count > 1 Then
            lValido = DigitoVerificador(Left(lDigitos, lTamanho - 2), byTipo) = Mid(lDigitos, lTamanho - 1, 1) AndAlso
                      DigitoVerificador(Left(lDigitos, lTamanho - 1), byTipo) = Right(lDigitos, 1)
        End If

        If Not lValido Then
            ExibeMensagem(If(byTipo = 0, "CNPJ", "CPF") & " inválido!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
        End If
        Return lValido
    End Function

    ''' <summary>
    ''' The check digit that follows byNumero: the sum of each digit times its weight (2, 3, ...
    ''' from the right; for a CNPJ the weights go back to 2 after 9), and 11 less the sum's
    ''' remainder of 11, or 0 when that gives 10 or 11.
    ''' </summary>
    Private Function DigitoVerificador(byNumero As String, byTipo As Integer) As String
        Dim lSoma As Integer
        Dim lPeso As Integer = 2

        For i As Integer = byNumero.Length To 1 Step -1
            lSoma += Val(Mid(byNumero, i, 1)) * lPeso
            lPeso += 1
            If byTipo = 0 AndAlso lPeso > 9 Then lPeso = 2
        Next

        Dim lDigito As Integer = 11 - lSoma Mod 11
        If lDigito >= 10 Then lDigito = 0
        Return lDigito.ToString
    End Function

#End Region

#Region "Telas de produção, balcão e configurações"

    ''' <summary>This terminal's rows (Chave, Dado) of TouchTerminalConfig, as ConfiguracaoRetaguarda edits them.</summary>
    Public Function CarregaTabelaConfiguracaoRetaguarda() As DataTable
        Dim lRs As New Recordset

        lRs.OpenService("SELECT Chave, Dado FROM TouchTerminalConfig WHERE Terminal = " & ValorSQL(glTerminal, Recordset.TP.Numerico) & " ORDER BY Chave", "TouchTerminalConfig", "GERAL")
        Return lRs.DataTable
    End Function

    ''' <summary>
    ''' Keeps the rows (Chave, Dado) of byConfiguracao, rows without a Chave left out, as this
    ''' terminal's rows of TouchTerminalConfig; False when the service failed.
    ''' </summary>
    Public Function GravaConfiguracaoRetaguarda(byConfiguracao As DataTable) As Boolean
        If Not ExclusaoService("TouchTerminalConfig", "WHERE Terminal = " & ValorSQL(glTerminal, Recordset.TP.Numerico)) Then Return False

        ' Select() leaves out the rows deleted in the grid.
        For Each lLinha As DataRow In byConfiguracao.Select()
            Dim lChave As String = Trim(glCommander.ValNull(lLinha("Chave"), ""))
            If lChave <> "" Then
                Dim lRs As New Recordset
                lRs.Add("Terminal", glTerminal, Recordset.TP.Numerico)
                lRs.Add("Chave", lChave, Recordset.TP.Texto)
                lRs.Add("Dado", glCommander.ValNull(lLinha("Dado"), ""), Recordset.TP.Texto)
                If Not ExecuteService("INSERT INTO TouchTerminalConfig " & lRs.Insert(), "GERAL", Guid.NewGuid) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>The comanda item byControle handed over at the counter: status 30 (AguardandoEntrega) to 40 (Entregue).</summary>
    Public Sub EntregaItemComanda(byControle As Double)
        ExecuteService("UPDATE Comanda SET Status = 40, DataEntrega = GETDATE() WHERE Controle = " & ValorSQL(byControle, Recordset.TP.Numerico), "GERAL", Guid.NewGuid, False, True)
    End Sub

#End Region

#Region "Pesquisa"

    ''' <summary>
    ''' The list search of a field (FrmCliente's F4 and list buttons): the search list byCampo's
    ''' ListaPesquisa names (Pesquisa, over ListaPesquisa), filtered by byWhere; the code chosen goes
    ''' into byCampo, which then looks it up.
    ''' </summary>
    Public Sub ProcuraCadastroGeral(byCampo As TextBoxEx.TextBoxEx, byWhere As String)
        Dim lPesquisa As New Pesquisa

        If lPesquisa.MontaListaSQL(byCampo.ListaPesquisa, byWhere) Then
            byCampo.Text = lPesquisa.glCodigo
            byCampo.ProcuraCadastro()
        End If
    End Sub

    ' The list search open (Pesquisa.MontaListaSQL shows it; FrmPesquisaComando runs its search).
    Public frmPesquisaClasse As FrmPesquisa

#End Region

End Module
