''' <summary>
''' The comanda functions the sales screen opens, closes and sells on (ModuloComanda), on rows of
''' the stand-in service.
''' </summary>
<TestFixture>
Public Class ComandaTests
    ''' <summary>
    ''' Runs before each test so no rows from another test count in the existence, status or stock
    ''' checks.
    ''' </summary>
    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("Comanda", "ComandaCadastro", "ComandaTeleEntrega", "Produto", "ProdutoBarra", "ComandaHistoricoCancelamento")
        ' glDataEntregar is a shared global that the stock test sets, so it is reset here.
        glDataEntregar = ""
    End Sub

    ''' <summary>
    ''' Inserts one item of comanda byComanda priced at 12.5. The Long that ExecuteServiceID gives
    ''' back is used by the tests as the item's Controle, the key EntregaItemComanda and
    ''' GravaHistoricoCancelamento take.
    ''' </summary>
    Private Function GravaItem(byComanda As Integer, byMesa As Integer, byProduto As Integer, byQuantidade As Double, byEncerrada As Integer) As Long
        Dim lRs As New Recordset
        ' TP.SemAspas writes the value into the SQL as is, so "@Controle" here and "GETDATE()"
        ' below are not quoted as text.
        lRs.Add("Controle", "@Controle", Recordset.TP.SemAspas)
        lRs.Add("Comanda", byComanda, Recordset.TP.Numerico)
        lRs.Add("Mesa", byMesa, Recordset.TP.Numerico)
        lRs.Add("Produto", byProduto, Recordset.TP.Numerico)
        lRs.Add("Quantidade", byQuantidade, Recordset.TP.Numerico)
        lRs.Add("ValorUnitario", 12.5, Recordset.TP.Numerico)
        lRs.Add("Data", "GETDATE()", Recordset.TP.SemAspas)
        lRs.Add("Encerrada", byEncerrada, Recordset.TP.Numerico)
        Return ExecuteServiceID("INSERT INTO Comanda " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False)
    End Function

    <Test>
    Public Sub ExisteAbertaFechadaEMesaDaComanda()
        ' Comanda 10 is open (Encerrada 0) on table 3, and comanda 20 is closed (Encerrada 1) on
        ' table 7.
        GravaItem(10, 3, 100, 1, 0)
        GravaItem(20, 7, 100, 1, 1)

        ' ComandaExiste is true whether the comanda is open or closed; 30 has no rows, so it is
        ' false.
        Assert.That(ComandaExiste(10), [Is].True)
        Assert.That(ComandaExiste(20), [Is].True)
        Assert.That(ComandaExiste(30), [Is].False)
        Assert.That(ComandaAberta(10), [Is].True)
        Assert.That(ComandaAberta(20), [Is].False)
        Assert.That(ComandaFechada(20), [Is].True)
        Assert.That(ComandaFechada(10), [Is].False)
        ' The table of a closed comanda: 1 looks at its closed items too, 0 only at the open ones.
        Assert.That(RetornaMesaComandaFechada(20, 1), [Is].EqualTo(7))
        ' Comanda 20 has only closed items, so looking at the open ones alone finds no table and
        ' gives 0.
        Assert.That(RetornaMesaComandaFechada(20, 0), [Is].EqualTo(0))
        Assert.That(RetornaMesaComandaFechada(10, 0), [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub CartaoBloqueadoEDeMenorDeIdade()
        ' Card 40 is blocked, 41 is an under-age card, and 42 is neither.
        Grava("ComandaCadastro", False, "Codigo", 40, "Bloqueada", 1)
        Grava("ComandaCadastro", False, "Codigo", 41, "MenorIdade", 1)
        Grava("ComandaCadastro", False, "Codigo", 42)

        Assert.That(VerificaComandaBloqueada(40), [Is].True)
        Assert.That(VerificaComandaBloqueada(42), [Is].False)
        Assert.That(VerificaComandaMenorIdade(41), [Is].True)
        ' VerificaComandaMenorIdade also leaves its answer in glMenorIdade. Checking 42 after 41
        ' shows that the global is cleared again, not only set.
        Assert.That(glMenorIdade, [Is].True)
        Assert.That(VerificaComandaMenorIdade(42), [Is].False)
        Assert.That(glMenorIdade, [Is].False)
    End Sub

    <Test>
    Public Sub ReabreEEncerraAComanda()
        ' Two closed items on table 2. AbrirComanda takes only the table, so the comanda it
        ' reopens is taken from pbComanda.
        GravaItem(50, 2, 100, 1, 1)
        GravaItem(50, 2, 200, 1, 1)
        pbComanda = 50

        ' Reopening makes the items open again and moves them to table 5.
        AbrirComanda(5)
        Assert.That(ComandaAberta(50), [Is].True)
        Assert.That(ComandaFechada(50), [Is].False)
        Assert.That(RetornaMesaComandaFechada(50, 0), [Is].EqualTo(5))

        ' Closing takes the comanda and the new table: both items become closed on table 6.
        EncerraComanda(50, 6)
        Assert.That(ComandaAberta(50), [Is].False)
        Assert.That(ComandaFechada(50), [Is].True)
        Dim lRs As New Recordset
        lRs.OpenService("SELECT Mesa, Enviado FROM Comanda WHERE Comanda = 50", "Comanda", "GERAL", False, False)
        ' A count of 2 shows both items are kept, and Fields reads the first of them.
        Assert.That(lRs.RecordCount, [Is].EqualTo(2))
        Assert.That(lRs.Fields("Mesa"), [Is].EqualTo(6))
        Assert.That(lRs.Fields("Enviado"), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub EntregaNoBalcaoPassaOItemDe30Para40()
        ' Two open items at table 0 on comanda 60; the UPDATE puts both at status 30, and only
        ' lItem is then delivered.
        Dim lItem As Long = GravaItem(60, 0, 100, 1, 0)
        GravaItem(60, 0, 200, 1, 0)
        ExecuteService("UPDATE Comanda SET Status = 30 WHERE Comanda = 60", "GERAL", Guid.NewGuid, False, False)

        EntregaItemComanda(lItem)

        Dim lRs As New Recordset
        ' ORDER BY Produto puts product 100, the delivered lItem, in the first row.
        lRs.OpenService("SELECT Status, DataEntrega FROM Comanda WHERE Comanda = 60 ORDER BY Produto", "Comanda", "GERAL", False, False)
        Assert.That(lRs.Fields("Status"), [Is].EqualTo(40))
        ' DataEntrega is stamped with the current time, checked within one minute.
        Assert.That(CDate(lRs.Fields("DataEntrega")), [Is].EqualTo(Now).Within(1).Minutes)
        lRs.MoveNext()
        Assert.That(lRs.Fields("Status"), [Is].EqualTo(30))
        ' The other item keeps status 30 and a null DataEntrega, so only the row with the given
        ' Controle changes.
        Assert.That(lRs.Fields("DataEntrega"), [Is].EqualTo(DBNull.Value))
    End Sub

    <Test>
    Public Sub DigitoVerificadorEAN13()
        ' EAN-13 check digit: for 789123456789, weights 1,3,1,3… give 7+24+9+3+2+9+4+15+6+21+8+27
        ' = 135, and 140 − 135 = 5. So 5 is right, 4 is wrong, and a letter is refused.
        Assert.That(CalculateCheckSum("7891234567895", False), [Is].True)
        Assert.That(CalculateCheckSum("7891234567894", False), [Is].False)
        Assert.That(CalculateCheckSum("789123456789A", False), [Is].False)
        ' A comanda number typed by hand is no EAN-13: taken only where the caller allows it.
        Assert.That(CalculateCheckSum("12", True), [Is].True)
        ' "12" is accepted only when the second argument is True.
        Assert.That(CalculateCheckSum("12", False), [Is].False)
        ' True does not let a 13-digit code with a wrong check digit through.
        Assert.That(CalculateCheckSum("7891234567894", True), [Is].False)
    End Sub

    <Test>
    Public Sub ProdutoDoCodigoDeBarrasEEtiquetaDePeso()
        ' Product 15 with one registered barcode.
        Grava("Produto", False, "Codigo", 15, "Nome", "Pão")
        Grava("ProdutoBarra", False, "Barra", "7891234567895", "Produto", 15)

        Assert.That(BuscaProdutoBarra("7891234567895"), [Is].EqualTo(15))
        ' A product code typed directly is found too. An unknown code (16) gives 0.
        Assert.That(BuscaProdutoBarra("15"), [Is].EqualTo(15))
        Assert.That(BuscaProdutoBarra("16"), [Is].EqualTo(0))
        ' A scale label (2, product 000150, value 012,50, check digit) is no registered barcode: the
        ' screen reads it as a weighed item once its check digit is right.
        Assert.That(BuscaProdutoBarra("2000150012500"), [Is].EqualTo(0))
        ' The label's check digit: 2+0+0+0+1+15+0+0+1+6+5+0 = 30, and 30 needs 0 to reach a
        ' multiple of 10. The last digit 0 is therefore right.
        Assert.That(CalculateCheckSum("2000150012500", False), [Is].True)
    End Sub

    <Test>
    Public Sub HistoricoDoItemEDaComandaCancelados()
        ' Comanda 60 has two items, lItem with quantity 2; comanda 61 has one more on the same
        ' table.
        Dim lItem As Long = GravaItem(60, 4, 100, 2, 0)
        GravaItem(60, 4, 200, 1, 0)
        GravaItem(61, 4, 300, 1, 0)

        ' Given an item's Controle, only that item is copied to the history, with its comanda,
        ' table, product and quantity.
        GravaHistoricoCancelamento(60, lItem)
        Dim lRs As New Recordset
        lRs.OpenService("SELECT ControleComanda, Comanda, Mesa, Produto, Quantidade FROM ComandaHistoricoCancelamento", "ComandaHistoricoCancelamento", "GERAL", False, False)
        Assert.That(lRs.RecordCount, [Is].EqualTo(1))
        Assert.That(lRs.Fields("ControleComanda"), [Is].EqualTo(lItem))
        Assert.That(lRs.Fields("Produto"), [Is].EqualTo(100))
        Assert.That(lRs.Fields("Quantidade"), [Is].EqualTo(2))

        ' Given 0, every item of comanda 60 is copied. The earlier row plus the comanda's two
        ' items makes 3.
        GravaHistoricoCancelamento(60, 0)
        lRs.OpenService("SELECT Produto FROM ComandaHistoricoCancelamento WHERE Comanda = 60", "ComandaHistoricoCancelamento", "GERAL", False, False)
        Assert.That(lRs.RecordCount, [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub EstoqueDiarioDisponivelNaDataDeEntrega()
        ' Product 100 has a daily stock of 10; product 200 has none.
        Grava("Produto", False, "Codigo", 100, "EstoqueDiario", 10)
        Grava("Produto", False, "Codigo", 200)
        GravaItem(70, 0, 100, 3, 0)
        ' A delivery for tomorrow does not take today's stock.
        GravaItem(71, 0, 100, 4, 0)
        Grava("ComandaTeleEntrega", False, "ComandaTeleEntrega", 71, "DataEntregar", Today.AddDays(1).ToString("yyyy-MM-dd 12:00"))
        ' glDataEntregar is the date the query compares each item's delivery date with.
        glDataEntregar = Today.ToString("yyyy-MM-dd")

        Dim lRs As New Recordset
        ' RetornaSqlQtdeItensDisponiveisParaDataEntrega only builds the SQL; OpenService returns
        ' True once the query opens.
        Assert.That(lRs.OpenService(RetornaSqlQtdeItensDisponiveisParaDataEntrega(100), "Comanda", "GERAL", False, False), [Is].True)
        ' 10 − 3 from comanda 70 = 7. The 4 of comanda 71 are dated tomorrow and are not taken.
        Assert.That(lRs.Fields("Disponivel"), [Is].EqualTo(7))
        lRs.OpenService(RetornaSqlQtdeItensDisponiveisParaDataEntrega(200), "Comanda", "GERAL", False, False)
        ' A product without daily stock gives −9999.
        Assert.That(lRs.Fields("Disponivel"), [Is].EqualTo(-9999))
    End Sub
End Class
