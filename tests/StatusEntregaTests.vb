Imports System.Reflection

''' <summary>
''' FrmStatusEntrega: a delivery order's status changed in its row, and the WhatsApp message built
''' from the order's items and totals. The form's own steps are called one by one: its order query
''' (BuscaComanda) uses CHARINDEX, which the stand-in cannot run, so the test gives the form the
''' order as that query gives it; and the notice after the change goes on the WPF MesaItens window,
''' which does not run here. No browser is opened.
''' </summary>
<TestFixture>
Public Class StatusEntregaTests
    Private fControle As Long

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("Comanda", "ComandaItemObservacao", "ComandaTeleEntrega", "Produto", "TouchObservacao")
        ImpressaoPadrao()

        Grava("Produto", False, "Codigo", 10, "Nome", "PIZZA")
        Grava("Produto", False, "Codigo", 11, "Nome", "REFRI")
        Grava("TouchObservacao", False, "Codigo", 1, "Nome", "BORDA+CHEDDAR")
        Dim lItem As Long = Grava("Comanda", True, "Comanda", 700, "Produto", 10, "Quantidade", 2, "ValorUnitario", 30)
        Grava("ComandaItemObservacao", True, "ControleComanda", lItem, "ObservacaoCodigo", 1, "ValorSomSub", 5, "Qtde", 1, "Tipo", 0)
        Grava("Comanda", True, "Comanda", 700, "Produto", 11, "Quantidade", 1, "ValorUnitario", 6)
        fControle = Grava("ComandaTeleEntrega", True, "ComandaTeleEntrega", 700, "StatusPedido", 20)
        Grava("ComandaTeleEntrega", True, "ComandaTeleEntrega", 701, "StatusPedido", 20)
    End Sub

    <TearDown>
    Public Sub Encerrar()
        ImpressaoPadrao()
    End Sub

    Private Shared Function Chama(byForm As FrmStatusEntrega, byMetodo As String) As Object
        Return GetType(FrmStatusEntrega).GetMethod(byMetodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(byForm, Nothing)
    End Function

    <Test>
    Public Sub MudaOStatusEMontaAMensagemDoWhatsApp()
        Using lForm As New FrmStatusEntrega(700, TipoComanda.TeleEntrega)
            Dim lComanda As Comanda = GetType(FrmStatusEntrega).GetField("fComanda", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lForm)
            lComanda.GetSetNumComanda = 700
            lComanda.GetSetControle = fControle
            lComanda.GetSetTipoEntrega = TipoEntrega.Entrega
            lComanda.GetSetOrigemComanda = OrigemComanda.Touch
            lComanda.GetSetNome = "Ana & Rui"
            lComanda.GetSetTelefone = "(51) 99999-0000"
            lComanda.GetSetEndereco = "Rua A, 10 - Centro"
            lComanda.GetSetValorTeleEntrega = 7
            lComanda.GetSetFormaPgto = "PIX"
            lComanda.GetSetStatus = Status.SaiuParaEntrega

            Assert.That(Chama(lForm, "AtualizarStatusComanda"), [Is].True)
            Assert.That(Le("SELECT StatusPedido FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = 700"), [Is].EqualTo(50))
            Assert.That(Le("SELECT StatusPedido FROM ComandaTeleEntrega WHERE ComandaTeleEntrega = 701"), [Is].EqualTo(20))

            Chama(lForm, "BuscaComandaItem")
            ' The message goes into the URL's query encoded whole: an ampersand would end it.
            Dim lEnviada As String = Chama(lForm, "GerarMensagemWhatsApp")
            Assert.That(lEnviada, [Does].Not.Contain("&").And.Not.Contain(" ").And.Contain("Ana%20%26%20Rui"))
            Dim lMensagem As String = Uri.UnescapeDataString(lEnviada)
            Assert.That(lMensagem, [Does].StartWith("Olá, Ana & Rui!" & vbLf & vbLf & "Gostaríamos de informar que seu pedido [700] *acabou de sair para a entrega!*" & vbLf & vbLf))
            Assert.That(lMensagem, [Does].Contain(" • 2 x PIZZA (R$ 30,00 cada)" & vbLf & "     *Adicionais: " & vbLf & "          BORDA+CHEDDAR (R$ 5,00)" & vbLf))
            Assert.That(lMensagem, [Does].Contain(" • 1 x REFRI (R$ 6,00)" & vbLf))
            Assert.That(lMensagem, [Does].Contain("*Forma de Pgto: PIX*"))
            ' Products: 2 x 30,00 + 2 x 5,00 + 6,00; then the delivery fee.
            Assert.That(lMensagem, [Does].Contain("*Total produtos: R$ 76,00*"))
            Assert.That(lMensagem, [Does].Contain("*Tele entrega: R$ 7,00*"))
            Assert.That(lMensagem, [Does].Contain("*TOTAL: R$ 83,00*"))
            Assert.That(lMensagem, [Does].Contain("Local de entrega: Rua A, 10 - Centro"))

            ' With free delivery the fee is not added.
            lComanda.GetSetFreteGratis = True
            lMensagem = Uri.UnescapeDataString(Chama(lForm, "GerarMensagemWhatsApp"))
            Assert.That(lMensagem, [Does].Contain("*Tele entrega: R$ 0,00 (GRÁTIS)*").And.Contain("*TOTAL: R$ 76,00*"))

            ' A delivered order gets no message, so WhatsApp is not opened.
            lComanda.GetSetStatus = Status.Entregue
            Assert.That(Chama(lForm, "GerarMensagemWhatsApp"), [Is].EqualTo(""))
        End Using
    End Sub
End Class
