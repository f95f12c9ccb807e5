Imports Balanca

''' <summary>
''' The self-service scale screen: FrmAutoPeso's timer reading the stand-in scale records one order
''' row per new stable weight, priced by the rule in Gravar.
''' </summary>
<TestFixture>
Public Class AutoPesoTests
    Private Const ProdutoPeso As Integer = 10
    Private Const ProdutoLivre As Integer = 11

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("Comanda", "Produto")
        GravaProduto(ProdutoPeso, "Buffet por quilo", 20)
        GravaProduto(ProdutoLivre, "Buffet livre", 35)
        pbComanda = 0
        glPesoAnt = 0
        glTimeOut = 0
    End Sub

    Private Sub GravaProduto(byCodigo As Integer, byNome As String, byPreco As Decimal)
        Dim lRs As New Recordset
        lRs.Add("Codigo", byCodigo, Recordset.TP.Numerico)
        lRs.Add("Nome", byNome, Recordset.TP.Texto)
        lRs.Add("ExPrecoVenda", byPreco, Recordset.TP.Numerico)
        ExecuteService("INSERT INTO Produto " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False)
    End Sub

    ''' <summary>The order rows, once there are byQtde of them or after the scale answered byPerguntas more times.</summary>
    Private Function Itens(byBalanca As BalancaSimulada, byQtde As Integer, Optional byPerguntas As Integer = 6) As Recordset
        Dim lRs As New Recordset
        Dim lAte As Integer = byBalanca.Perguntas + byPerguntas
        Dim lFim As Date = Now.AddSeconds(15)
        Do
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
            lRs.OpenService("SELECT Comanda, Produto, Quantidade, ValorUnitario, Encerrada FROM Comanda ORDER BY Controle", "Comanda", "GERAL", False, False)
        Loop Until lRs.RecordCount >= byQtde OrElse byBalanca.Perguntas >= lAte OrElse Now > lFim
        Return lRs
    End Function

    <Test>
    Public Sub TimerGravaCadaPesoEstavelNovo()
        Using lBalanca As New BalancaSimulada()
            Dim lTela As New FrmAutoPeso
            ' Load's schedule query (CONVERT, DATEPART) is SQL Server's; the stand-in service cannot
            ' run it, so the products it finds are given here.
            GetType(FrmAutoPeso).GetField("fProdutoPeso", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(lTela, CLng(ProdutoPeso))
            GetType(FrmAutoPeso).GetField("fProdutoLivre", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(lTela, CLng(ProdutoLivre))
            glPortaSerialBalanca = lBalanca.Porta
            lBalanca.Peso = 0.35D
            BuscaModeloBalanca()
            IniciaBalanca(lTela.BalancaTimer, lTela)
            Try
                ' 350 g at 20/kg is 7, under the flat 35: sold by the kilo.
                Dim lRs As Recordset = Itens(lBalanca, 1)
                Assert.That(lRs.RecordCount, [Is].EqualTo(1))
                Assert.That(lRs("Comanda"), [Is].GreaterThan(0))
                Assert.That(lRs("Produto"), [Is].EqualTo(ProdutoPeso))
                Assert.That(lRs("Quantidade"), [Is].EqualTo(0.35))
                Assert.That(lRs("ValorUnitario"), [Is].EqualTo(20))
                Assert.That(lRs("Encerrada"), [Is].EqualTo(1))

                ' 3 g more is the same plate: nothing new.
                lBalanca.Peso = 0.353D
                Assert.That(Itens(lBalanca, 2).RecordCount, [Is].EqualTo(1))

                ' Over 1 kg the flat price is charged, though 1.2 kg by the kilo would be 24.
                lBalanca.Peso = 1.2D
                lRs = Itens(lBalanca, 2)
                Assert.That(lRs.RecordCount, [Is].EqualTo(2))
                lRs.MoveNext()
                Assert.That(lRs("Produto"), [Is].EqualTo(ProdutoLivre))
                Assert.That(lRs("Quantidade"), [Is].EqualTo(1))
                Assert.That(lRs("ValorUnitario"), [Is].EqualTo(35))
            Finally
                FinalizaBalanca(lTela.BalancaTimer, lTela)
                lTela.Dispose()
            End Try
        End Using
    End Sub
End Class
