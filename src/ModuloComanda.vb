''' <summary>
''' The comanda (tab) functions of the sales screen, on the rows of the table Comanda (one row per
''' item; Encerrada 1 once the comanda is closed) and on the comanda cards of ComandaCadastro.
''' Plain types only, so the module loads where WPF is not there (Mono).
''' </summary>
Module ModuloComanda

    ''' <summary>True when the query byComando returns a row.</summary>
    Private Function RetornaRegistro(byComando As String, byTabela As String) As Boolean
        Dim lRs As New Recordset
        lRs.OpenService(byComando, byTabela, "GERAL", False, True, 0)
        Return Not lRs.EOF
    End Function

    ''' <summary>True when byComanda has items, open or closed.</summary>
    Public Function ComandaExiste(byComanda As Double) As Boolean
        Return RetornaRegistro("SELECT Controle FROM Comanda WHERE Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico), "Comanda")
    End Function

    ''' <summary>True when byComanda has items not yet closed (Encerrada 0).</summary>
    Public Function ComandaAberta(byComanda As Double) As Boolean
        Return RetornaRegistro("SELECT Controle FROM Comanda WHERE Encerrada = 0 AND Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico), "Comanda")
    End Function

    ''' <summary>True when byComanda has closed items (Encerrada 1).</summary>
    Public Function ComandaFechada(byComanda As Double) As Boolean
        Return RetornaRegistro("SELECT Controle FROM Comanda WHERE Encerrada = 1 AND Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico), "Comanda")
    End Function

    ''' <summary>
    ''' The table of byComanda, from its last item: byEncerrada 0 looks at the open items only, 1 at
    ''' the open and the closed ones. 0 when there is none.
    ''' </summary>
    Public Function RetornaMesaComandaFechada(byComanda As Double, byEncerrada As Integer) As Double
        Dim lRs As New Recordset

        lRs.OpenService("SELECT Mesa FROM Comanda WHERE Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico) &
                        " AND Encerrada <= " & ValorSQL(byEncerrada, Recordset.TP.Numerico) & " ORDER BY Controle DESC", "Comanda", "GERAL", False, True, 0)
        If lRs.EOF Then Return 0
        Return glCommander.ValNull(lRs.Fields("Mesa"), "**")
    End Function

    ''' <summary>True when the card of byComanda is blocked (ComandaCadastro.Bloqueada).</summary>
    Public Function VerificaComandaBloqueada(byComanda As Double) As Boolean
        Return RetornaRegistro("SELECT Codigo FROM ComandaCadastro WHERE Bloqueada <> 0 AND Codigo = " & ValorSQL(byComanda, Recordset.TP.Numerico), "ComandaCadastro")
    End Function

    ''' <summary>
    ''' True when the card of byComanda is one of an under-age customer (ComandaCadastro.MenorIdade);
    ''' kept in glMenorIdade, which refuses the products forbidden to minors.
    ''' </summary>
    Public Function VerificaComandaMenorIdade(byComanda As Double) As Boolean
        glMenorIdade = RetornaRegistro("SELECT Codigo FROM ComandaCadastro WHERE MenorIdade <> 0 AND Codigo = " & ValorSQL(byComanda, Recordset.TP.Numerico), "ComandaCadastro")
        Return glMenorIdade
    End Function

    ''' <summary>Opens pbComanda again, or keeps it open, on the table byMesa.</summary>
    Public Sub AbrirComanda(byMesa As Double)
        Dim lRs As New Recordset

        lRs.Add("Encerrada", 0, Recordset.TP.Numerico)
        lRs.Add("Mesa", byMesa, Recordset.TP.Numerico)
        glCommander.AtribuirDataOperador(lRs)
        ExecuteService("UPDATE Comanda " & lRs.Update() & " WHERE Comanda = " & ValorSQL(pbComanda, Recordset.TP.Numerico), "GERAL", Guid.NewGuid, False, True)
    End Sub

    ''' <summary>Closes the open items of byComanda on the table byMesa: Encerrada, and sent to production.</summary>
    Public Sub EncerraComanda(byComanda As Double, byMesa As Double)
        Dim lRs As New Recordset

        lRs.Add("Encerrada", 1, Recordset.TP.Numerico)
        lRs.Add("Enviado", 1, Recordset.TP.Numerico)
        lRs.Add("Mesa", byMesa, Recordset.TP.Numerico)
        glCommander.AtribuirDataOperador(lRs)
        ExecuteService("UPDATE Comanda " & lRs.Update() & " WHERE Encerrada = 0 AND Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico), "GERAL", Guid.NewGuid, False, True)
    End Sub

    ''' <summary>
    ''' True when byCodigo is an EAN-13 code whose last digit is its check digit. With
    ''' byAceitaOutroTamanho a code of another length (a comanda number typed by hand) is taken too.
    ''' </summary>
    Public Function CalculateCheckSum(byCodigo As String, byAceitaOutroTamanho As Boolean) As Boolean
        Dim lSoma As Integer

        byCodigo = Trim(byCodigo)
        If byCodigo.Length <> 13 Then Return byAceitaOutroTamanho
        If Not byCodigo.All(Function(c) Char.IsDigit(c)) Then Return False

        ' Digits 1 to 12 weigh 1, 3, 1, 3 ...; the check digit takes the sum to a multiple of 10.
        For i As Integer = 0 To 11
            lSoma += Val(byCodigo(i)) * If(i Mod 2 = 0, 1, 3)
        Next
        Return (10 - lSoma Mod 10) Mod 10 = Val(byCodigo(12))
    End Function

    ''' <summary>
    ''' The product of the barcode byCodigo (ProdutoBarra), else the product whose code it is; 0 when
    ''' there is none.
    ''' </summary>
    Public Function BuscaProdutoBarra(byCodigo As String) As Double
        Dim lRs As New Recordset

        lRs.OpenService("SELECT Produto FROM ProdutoBarra WHERE Barra = " & ValorSQL(byCodigo, Recordset.TP.Texto), "ProdutoBarra", "GERAL", False, True, 0)
        If Not lRs.EOF Then Return lRs.Fields("Produto")

        If Not IsNumeric(byCodigo) Then Return 0
        lRs.OpenService("SELECT Codigo FROM Produto WHERE Codigo = " & ValorSQL(byCodigo, Recordset.TP.Numerico), "Produto", "GERAL", False, True, 0)
        If lRs.EOF Then Return 0
        Return lRs.Fields("Codigo")
    End Function

    ''' <summary>
    ''' Keeps the items cancelled from byComanda in ComandaHistoricoCancelamento before they are
    ''' deleted: the item byControle, or all of them when byControle is 0.
    ''' </summary>
    Public Sub GravaHistoricoCancelamento(byComanda As Double, byControle As Double)
        Dim lComando As String

        lComando = "INSERT INTO ComandaHistoricoCancelamento (ControleComanda, Comanda, Mesa, Produto, Quantidade, ValorUnitario, Vendedor, Data, DataAlt, OperadorAlt) " &
                   "SELECT Controle, Comanda, Mesa, Produto, Quantidade, ValorUnitario, Vendedor, Data, GETDATE(), " & ValorSQL(glCommander.Operador, Recordset.TP.Numerico) & " " &
                   "FROM Comanda WHERE Comanda = " & ValorSQL(byComanda, Recordset.TP.Numerico)
        If byControle > 0 Then lComando &= " AND Controle = " & ValorSQL(byControle, Recordset.TP.Numerico)
        ExecuteService(lComando, "GERAL", Guid.NewGuid, False, True)
    End Sub

    ''' <summary>
    ''' The query of the quantity of byProduto still available for the delivery date glDataEntregar
    ''' (today when not set), in the column Disponivel: its daily stock (Produto.EstoqueDiario)
    ''' less what the comandas to deliver that day hold; -9999 when the product has no daily stock.
    ''' </summary>
    Public Function RetornaSqlQtdeItensDisponiveisParaDataEntrega(byProduto As Double) As String
        Dim lDia As Date = If(IsDate(glDataEntregar), CDate(glDataEntregar), Today)
        Dim lDataEntrega As String = "COALESCE(ComandaTeleEntrega.DataEntregar, ComandaVemBuscar.DataEntregar, Comanda.Data)"

        Return "SELECT CASE WHEN Produto.EstoqueDiario > 0 THEN Produto.EstoqueDiario - ISNULL((" &
               "SELECT SUM(Comanda.Quantidade) FROM Comanda " &
               "LEFT JOIN ComandaTeleEntrega ON ComandaTeleEntrega.ComandaTeleEntrega = Comanda.Comanda " &
               "LEFT JOIN ComandaVemBuscar ON ComandaVemBuscar.ComandaVemBuscar = Comanda.Comanda " &
               "WHERE Comanda.Produto = Produto.Codigo " &
               "AND " & lDataEntrega & " >= " & ValorSQL(lDia.ToString("yyyy-MM-dd"), Recordset.TP.Texto) & " " &
               "AND " & lDataEntrega & " < " & ValorSQL(lDia.AddDays(1).ToString("yyyy-MM-dd"), Recordset.TP.Texto) &
               "), 0) ELSE -9999 END AS Disponivel " &
               "FROM Produto WHERE Codigo = " & ValorSQL(byProduto, Recordset.TP.Numerico)
    End Function

    ''' <summary>
    ''' The statements that bring this operator's processed prices (ComandaListaPreco) up to today's
    ''' prices of TabelaListaPreco, put in front of a query so that it reads them current.
    ''' </summary>
    Public Function Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente() As String
        Dim lOperador As String = ValorSQL(glUsuario, Recordset.TP.Numerico)
        Dim lLista As String = ValorSQL(glListaPreco, Recordset.TP.Numerico)

        Return "DELETE FROM ComandaListaPreco WHERE Operador = " & lOperador & " AND Lista = " & lLista & "; " &
               "INSERT INTO ComandaListaPreco (Operador, Lista, Produto, Un, Preco) " &
               "SELECT " & lOperador & ", " & lLista & ", Produto, Un, Preco " &
               "FROM TabelaListaPreco (" & lLista & ", " & ValorSQL(Today.ToString("yyyy-MM-dd"), Recordset.TP.Texto) & ", 0, 0); "
    End Function

    ''' <summary>
    ''' Starts the cash register (the program of the terminal setting CaminhoPDV, PDV.exe beside this
    ''' one by default) with byComanda, when there is one, and byParametros on its command line.
    ''' </summary>
    Public Sub ChamaPDV(byComanda As Double, byParametros As String)
        Dim lPrograma As String = GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "CaminhoPDV", glCommander.Path & "\PDV.exe")
        Dim lArgumentos As String = byParametros

        If byComanda > 0 Then lArgumentos = Trim(byComanda & " " & byParametros)
        Try
            Process.Start(lPrograma, lArgumentos)
        Catch ex As Exception
            ExibeMensagem("Não foi possível abrir o PDV (" & lPrograma & ")" & vbCrLf & ex.Message, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
        End Try
    End Sub

End Module
