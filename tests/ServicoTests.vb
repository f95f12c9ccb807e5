''' <summary>The data path every screen rests on: the program's own service calls against the stand-in.</summary>
<TestFixture>
Public Class ServicoTests
    <SetUp>
    Public Sub Preparar()
        ' Empties Comanda before each test, so the counts and paging totals below see only the
        ' three rows the test writes.
        ServicoLocal.Limpar("Comanda")
    End Sub

    ''' <summary>
    ''' Inserts one Comanda row and returns what ExecuteServiceID gives back; the test compares that
    ''' value with the Controle read back, so it is the new row's Controle.
    ''' </summary>
    Private Function GravaItem(byComanda As Integer, byProduto As Integer) As Long
        Dim lRs As New Recordset
        ' SemAspas places @Controle into the insert unquoted, while Text values get quoted.
        lRs.Add("Controle", "@Controle", Recordset.TP.SemAspas)
        lRs.Add("Comanda", byComanda, Recordset.TP.Numerico)
        lRs.Add("Produto", byProduto, Recordset.TP.Numerico)
        ' The apostrophe checks that the text survives the insert's quoting and reads back
        ' unchanged.
        lRs.Add("Observacao", "sem cebola d'água", Recordset.TP.Text)
        glCommander.AtribuirDataOperador(lRs)
        Return ExecuteServiceID("INSERT INTO Comanda " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False)
    End Function

    <Test>
    Public Sub GravaLePaginaEExcluiPeloServico()
        Dim lPrimeiro As Long = GravaItem(7, 100)
        GravaItem(7, 200)
        GravaItem(7, 300)
        Assert.That(lPrimeiro, [Is].GreaterThan(0))
        ' Only the 200 row is updated, so the second row in Produto order shows Status 20.
        Assert.That(ExecuteService("UPDATE Comanda SET Status = 20 WHERE Produto = 200", "GERAL", Guid.NewGuid, False, False), [Is].True)

        Dim lRs As New Recordset
        Assert.That(lRs.OpenService("SELECT Controle, Produto, Status, Observacao FROM Comanda WHERE Comanda = 7 ORDER BY Produto", "Comanda", "GERAL", False, False), [Is].True)
        Assert.That(lRs.EOF, [Is].False)
        Assert.That(lRs.Fields("Controle"), [Is].EqualTo(lPrimeiro))
        Assert.That(lRs!Observacao, [Is].EqualTo("sem cebola d'água"))
        lRs.MoveNext()
        Assert.That(lRs("Status"), [Is].EqualTo(20))
        lRs.MoveNext()
        ' Three rows were written, so the third MoveNext passes the last one and sets EOF.
        lRs.MoveNext()
        Assert.That(lRs.EOF, [Is].True)

        Dim lTotal As Long
        Dim lPagina As New Recordset
        ' With both page arguments at 2 and three rows, one row is left: Produto 300; lTotal takes
        ' the count query's result.
        lPagina.OpenServicePAGE("SELECT Produto FROM Comanda ORDER BY Produto", "Comanda", "GERAL", 2, 2, lTotal, "SELECT COUNT(0) FROM Comanda")
        Assert.That(lTotal, [Is].EqualTo(3))
        Assert.That(lPagina.RecordCount, [Is].EqualTo(1))
        Assert.That(lPagina.Fields("Produto"), [Is].EqualTo(300))

        ' Deleting the 100 row leaves two rows, with 200 first.
        Assert.That(ExclusaoService("Comanda", "WHERE Produto = 100"), [Is].True)
        lRs.OpenService("SELECT Produto FROM Comanda ORDER BY Produto", "Comanda", "GERAL")
        Assert.That(lRs.RecordCount, [Is].EqualTo(2))
        Assert.That(lRs.Fields("Produto"), [Is].EqualTo(200))

        ' A where that compares a text column, with its quotes.
        Dim lExcluiu As Boolean
        ' No collected messages plus a True result show that the where with its doubled quote was
        ' accepted.
        Assert.That(ClienteTests.Mensagens(Sub() lExcluiu = ExclusaoService("Comanda", "WHERE Produto = 300 AND Observacao = 'sem cebola d''água'")), [Is].Empty)
        Assert.That(lExcluiu, [Is].True)
        lRs.OpenService("SELECT Produto FROM Comanda", "Comanda", "GERAL")
        Assert.That(lRs.RecordCount, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub ComandoRecusadoPeloServidorNaoLancaExcecao()
        Dim lRs As New Recordset
        ' A statement the server refuses gives False or 0 rather than an exception, and the
        ' recordset stays at EOF.
        Assert.That(lRs.OpenService("SELECT * FROM TabelaQueNaoExiste", "X", "GERAL", False, False), [Is].False)
        Assert.That(lRs.EOF, [Is].True)
        Assert.That(ExecuteService("UPDATE TabelaQueNaoExiste SET A = 1", "GERAL", Guid.NewGuid, False, False), [Is].False)
        Assert.That(ExecuteServiceID("INSERT INTO TabelaQueNaoExiste (A) VALUES (1)", "GERAL", Guid.NewGuid, False, False), [Is].EqualTo(0))
    End Sub
End Class
