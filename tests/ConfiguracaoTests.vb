''' <summary>
''' The settings the start loads: the terminal's number from its registry settings (Inicia), then
''' that terminal's rows of TouchTerminalConfig (CarregaConfiguracaoRetaguarda).
''' </summary>
<TestFixture>
Public Class ConfiguracaoTests
    ''' <summary>
    ''' SaveSetting keys the registry by program name. The running process's name puts the terminal
    ''' number where Inicia reads it, as the glTerminal assert shows.
    ''' </summary>
    Private ReadOnly fPrograma As String = Process.GetCurrentProcess.ProcessName

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("TouchTerminalConfig")
        ' Terminal 7 is the one Inicia must pick up, so only its rows below count.
        SaveSetting(fPrograma, "Configurações", "TouchTerminalVendaTerminal", "7")
    End Sub

    <TearDown>
    Public Sub Encerrar()
        ' Removing the value keeps it from lingering in the user's registry after the test.
        DeleteSetting(fPrograma, "Configurações", "TouchTerminalVendaTerminal")
    End Sub

    Private Sub GravaConfiguracao(byTerminal As Integer, byChave As String, byDado As String)
        Dim lRs As New Recordset
        lRs.Add("Terminal", byTerminal, Recordset.TP.Numerico)
        lRs.Add("Chave", byChave, Recordset.TP.Texto)
        lRs.Add("Dado", byDado, Recordset.TP.Texto)
        ' ExecuteService returns True when the INSERT runs.
        Assert.That(ExecuteService("INSERT INTO TouchTerminalConfig " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False), [Is].True)
    End Sub

    <Test>
    Public Sub CarregaAsLinhasDoTerminalEPadraoSemLinha()
        GravaConfiguracao(7, "ImprimirComandaTCPIP", "1")
        GravaConfiguracao(7, "AvancarCabecalhoLinhas", "3")
        ' Terminal 8's rows must not be loaded: AvancarCabecalhoLinhas has to stay 3, not 9, and
        ' ListaPreco must not become 4.
        GravaConfiguracao(8, "AvancarCabecalhoLinhas", "9")
        GravaConfiguracao(8, "ListaPreco", "4")
        ' Both globals start away from the expected values, so the asserts show that loading
        ' changed them.
        glImprimirComandaTCPIP = False
        glListaPreco = 5

        ' Inicia must come first: it sets glTerminal, and that decides which rows
        ' CarregaConfiguracaoRetaguarda reads.
        Inicia()
        CarregaConfiguracaoRetaguarda()

        Assert.That(glTerminal, [Is].EqualTo(7))
        Assert.That(glImprimirComandaTCPIP, [Is].True)
        Assert.That(glAvancarCabecalhoLinhas, [Is].EqualTo(3))
        ' Terminal 7 has no ListaPreco row: price list 1.
        Assert.That(glListaPreco, [Is].EqualTo(1))
    End Sub
End Class
