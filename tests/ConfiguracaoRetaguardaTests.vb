''' <summary>
''' The settings window's job: what ConfiguracaoRetaguarda keeps of this terminal's rows of
''' TouchTerminalConfig (CarregaTabelaConfiguracaoRetaguarda, GravaConfiguracaoRetaguarda) is what
''' CarregaConfiguracaoRetaguarda loads.
''' </summary>
<TestFixture>
Public Class ConfiguracaoRetaguardaTests
    Private fTerminal As Integer

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("TouchTerminalConfig")
        fTerminal = glTerminal
    End Sub

    <TearDown>
    Public Sub Encerrar()
        glTerminal = fTerminal
    End Sub

    ''' <summary>Adds the pairs (Chave, Dado) to the rows of byTerminal, as typed in the grid, and saves.</summary>
    Private Sub Grava(byTerminal As Integer, ParamArray byChaveDado As String())
        glTerminal = byTerminal
        Dim lTabela As DataTable = CarregaTabelaConfiguracaoRetaguarda()
        For i As Integer = 0 To byChaveDado.Length - 1 Step 2
            lTabela.Rows.Add(byChaveDado(i), byChaveDado(i + 1))
        Next
        Assert.That(GravaConfiguracaoRetaguarda(lTabela), [Is].True)
    End Sub

    <Test>
    Public Sub GravaAsLinhasEditadasDoTerminalECarregaAsMesmas()
        Grava(8, "ExigirSenha", "1")
        Grava(7, "ExigirSenha", "1", "AvancarCabecalhoLinhas", "3")

        ' Edited as in the grid: a row deleted, one changed, one added, and a new row left without
        ' a key.
        Dim lTabela As DataTable = CarregaTabelaConfiguracaoRetaguarda()
        Assert.That(lTabela.Rows.Count, [Is].EqualTo(2))
        lTabela.Select("Chave = 'ExigirSenha'")(0).Delete()
        lTabela.Select("Chave = 'AvancarCabecalhoLinhas'")(0)("Dado") = "5"
        lTabela.Rows.Add("ListaPreco", "4")
        lTabela.Rows.Add(DBNull.Value, "9")

        Assert.That(GravaConfiguracaoRetaguarda(lTabela), [Is].True)
        glExigirSenha = True
        CarregaConfiguracaoRetaguarda()

        Assert.That(glExigirSenha, [Is].False)
        Assert.That(glAvancarCabecalhoLinhas, [Is].EqualTo(5))
        Assert.That(glListaPreco, [Is].EqualTo(4))
        Assert.That(CarregaTabelaConfiguracaoRetaguarda().Rows.Count, [Is].EqualTo(2))

        ' The other terminal keeps its rows.
        glTerminal = 8
        CarregaConfiguracaoRetaguarda()
        Assert.That(glExigirSenha, [Is].True)
    End Sub
End Class
