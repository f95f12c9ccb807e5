Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The jobs of the customer form FrmCliente as the program opens it: a new customer with the next
''' free code, saved and starting a delivery order; a customer changed, starting a pickup order; the
''' CPF/CNPJ look-up; the delivery addresses (FrmEndereco); the past items a new order repeats; the
''' shortcut list (F1).
''' </summary>
Partial Public Class ClienteTests

    ''' <summary>
    ''' The code is concatenated into the query as a number. A test checks EOF on the result to tell
    ''' that no customer was written under that code.
    ''' </summary>
    Private Shared Function LeCliente(byCodigo As Integer) As Recordset
        Dim lRs As New Recordset
        lRs.OpenService("SELECT * FROM Forcli WHERE Codigo = " & byCodigo, "Forcli", "GERAL")
        Return lRs
    End Function

    ''' <summary>The company, its city and country, the state's region and an operator allowed to register customers.</summary>
    Private Shared Sub PreparaCadastro()
        ' The cadastro tables are emptied so that free customer codes and order numbers start from
        ' a known state. The Grava calls then give the company (CEP 95020-000, city 4305108,
        ' country 1058) that a new customer's address is expected to copy.
        ServicoLocal.Limpar("Forcli", "ForcliTipo", "Endereco", "Contato", "ContatoTipo", "Operador", "Empresa", "EntradaPadrao", "UFREGIAO", "Cidade", "LivPaises")
        Grava("Empresa", False, "Codigo", 1, "CEP", "95020-000", "CodigoCidade", 4305108, "UF", "RS", "CodPais", 1058)
        Grava("Cidade", False, "Codigo", 4305108, "Nome", "CAXIAS DO SUL", "UF", "RS")
        Grava("LivPaises", False, "Codigo", 1058, "Nome", "BRASIL")
        Grava("UFREGIAO", False, "Estado", "RS", "Regiao", 5)
        ' Every character of PERMITIR is '1', and the next line makes operator 1 the current one.
        Grava("Operador", False, "Codigo", 1, "Nome", "CAIXA", "PERMITIR", New String("1"c, 40))
        glCommander.Operador = 1
        Inicia()
        ' The order globals are reset because the tests assert on them after F3. A value left over
        ' from an earlier test would make those asserts pass or fail for the wrong reason.
        pbComanda = 0
        pbComandaTeleEntrega = 0
        pbComandaVemBuscar = 0
        pbClienteComandaTeleEntregaVemBuscar = 0
        pbNomeVemBuscarTeleEntrega = ""
    End Sub

    ''' <summary>FrmCliente as the program opens it (frmClienteClasse), shown, with a delivery time ahead.</summary>
    Private Shared Function AbreCliente(Optional byCodigo As String = "0", Optional byVemBuscar As Boolean = False) As FrmCliente
        ' The form goes into frmClienteClasse, the global the program uses, rather than a local.
        ' pbVemBuscar is set before Show, so it is in place when the form loads.
        frmClienteClasse = New FrmCliente With {.pbVemBuscar = byVemBuscar}
        ' The code is in the box before Show, which is how ClienteAlteradoAbreVemBuscar finds
        ' customer 5 already read back on opening.
        frmClienteClasse.txtCodigo.Text = byCodigo
        frmClienteClasse.Show()
        ' DoEvents lets the work queued by Show run before the test touches the controls.
        System.Windows.Forms.Application.DoEvents()
        ' The date picker is found by name inside GroupBox1. The date is tomorrow and the time
        ' 12:00, so the delivery lies ahead. These exact values reappear in glDataEntregar and
        ' DataEntregar.
        CType(frmClienteClasse.GroupBox1.Controls("txtDataEntrega"), DateTimePicker).Value = Today.AddDays(1)
        frmClienteClasse.txtHoraEntrega.Text = "12:00"
        Return frmClienteClasse
    End Function

    <Test>
    Public Sub NovoClienteGravadoAbreTeleEntrega()
        PreparaCadastro()
        Grava("Forcli", False, "Codigo", 1, "Nome", "ANA")
        Grava("Forcli", False, "Codigo", 2, "Nome", "BETO")
        Dim lForm As FrmCliente = AbreCliente()

        ' Customers 1 and 2 exist, so the free code expected from F2 is 3.
        lForm.ProcessaEvento(Keys.F2)
        ' The next free code, kept for the next one; the address starts from the company's.
        Assert.That(lForm.txtCodigo.Text, [Is].EqualTo("3"))
        Assert.That(PegaEntradaPadraoService("ClientePROXIMOCLIENTE"), [Is].EqualTo("3"))
        Assert.That(lForm.txtNomeCidade.Text, [Is].EqualTo("CAXIAS DO SUL"))
        ' A new customer defaults to CPF, type 2. CNPJ is type 1, as the TipoDocumento values
        ' asserted in the other tests pair them.
        Assert.That(lForm.cmbTipoDocumento.Text, [Is].EqualTo("2 - CPF"))

        lForm.txtNome.Text = "Maria Souza"
        ' By the CPF check-digit rule, 529.982.247 gives 2 (sum 295, remainder 9, 11 − 9) and then
        ' 5 (sum 347, remainder 6, 11 − 6). So this ending, -24, fails, and the -25 typed later
        ' passes.
        lForm.txtDocumento.Text = "529.982.247-24"
        lForm.txtFone.Text = "(54) 3222-1111"
        lForm.txtEndereco.Text = "Rua Sinimbu"
        lForm.txtNumeroEndereco.Text = "100"
        lForm.txtBairro.Text = "Centro"

        ' A wrong CPF: nothing is written and the form stays.
        Assert.That(Mensagens(Sub() lForm.ProcessaEvento(Keys.F3)), [Is].EqualTo({"Confirma dados?", "CPF inválido!"}))
        ' The confirmation came first and the CPF check after it, yet code 3 has no row, so the
        ' refused save wrote nothing.
        Assert.That(LeCliente(3).EOF, [Is].True)
        Assert.That(lForm.IsDisposed, [Is].False)

        lForm.txtDocumento.Text = "529.982.247-25"
        ' Only the confirmation shows this time, so the save goes through and, per the asserts
        ' below, the form closes.
        Assert.That(Mensagens(Sub() lForm.ProcessaEvento(Keys.F3)), [Is].EqualTo({"Confirma dados?"}))

        Dim lCliente As Recordset = LeCliente(3)
        Assert.That(lCliente.EOF, [Is].False)
        ' The name and street come back upper-cased, while the document and phone keep their
        ' typing. CEP, city and UF were never typed, so they must be the company's from
        ' PreparaCadastro.
        Assert.That(lCliente!Nome, [Is].EqualTo("MARIA SOUZA"))
        Assert.That(lCliente!TipoDocumento, [Is].EqualTo(2))
        Assert.That(lCliente!Documento, [Is].EqualTo("529.982.247-25"))
        Assert.That(lCliente!Endereco, [Is].EqualTo("RUA SINIMBU"))
        Assert.That(lCliente!CEP, [Is].EqualTo("95020-000"))
        Assert.That(lCliente!CodigoCidade, [Is].EqualTo(4305108))
        Assert.That(lCliente!Cidade, [Is].EqualTo("CAXIAS DO SUL"))
        Assert.That(lCliente!UF, [Is].EqualTo("RS"))
        Assert.That(lCliente!Fone, [Is].EqualTo("(54) 3222-1111"))

        ' Saved outside an edit, F3 opens the delivery comanda for the customer and closes.
        Assert.That(lForm.IsDisposed, [Is].True)
        ' The asserts expect order 1 on the emptied tables. The order carries customer 3 and the
        ' upper-cased name.
        Assert.That(pbComanda, [Is].EqualTo(1))
        Assert.That(pbComandaTeleEntrega, [Is].EqualTo(1))
        Assert.That(pbComandaVemBuscar, [Is].EqualTo(0))
        Assert.That(pbClienteComandaTeleEntregaVemBuscar, [Is].EqualTo(3))
        Assert.That(pbNomeVemBuscarTeleEntrega, [Is].EqualTo("MARIA SOUZA"))
        Assert.That(glHoraEntregar, [Is].EqualTo("12:00"))
        Assert.That(CDate(glDataEntregar), [Is].EqualTo(Today.AddDays(1)))

        ' What the closing writes first: the order's row, once.
        GravaComandaTeleEntregaVemBuscar()
        ' The second call is deliberate: the count of 1 below shows that a repeat does not add a
        ' second row.
        GravaComandaTeleEntregaVemBuscar()
        Dim lPedido As New Recordset
        lPedido.OpenService("SELECT * FROM ComandaTeleEntrega", "ComandaTeleEntrega", "GERAL")
        Assert.That(lPedido.RecordCount, [Is].EqualTo(1))
        Assert.That(lPedido!ComandaTeleEntrega, [Is].EqualTo(1))
        Assert.That(lPedido!Cliente, [Is].EqualTo(3))
        Assert.That(lPedido!Nome, [Is].EqualTo("MARIA SOUZA"))
        ' DataEntregar joins the date and time chosen in AbreCliente: tomorrow plus 12 hours.
        Assert.That(lPedido!DataEntregar, [Is].EqualTo(Today.AddDays(1).AddHours(12)))
    End Sub

    <Test>
    Public Sub ClienteAlteradoAbreVemBuscar()
        PreparaCadastro()
        ' Customer 5 is a company, TipoDocumento 1, with its CNPJ stored already formatted.
        Grava("Forcli", False, "Codigo", 5, "Nome", "JOAO", "TipoDocumento", 1, "Documento", "11.222.333/0001-81", "UF", "RS", "Fone", "5432221111")
        Dim lForm As FrmCliente = AbreCliente("5", byVemBuscar:=True)

        ' Read back on opening.
        Assert.That(lForm.Text, [Is].EqualTo("Cliente - VEM BUSCAR"))
        Assert.That(lForm.txtNome.Text, [Is].EqualTo("JOAO"))
        Assert.That(lForm.cmbTipoDocumento.Text, [Is].EqualTo("1 - CNPJ"))
        Assert.That(lForm.txtDocumento.Text, [Is].EqualTo("11.222.333/0001-81"))
        ' An existing customer opens with gbDados disabled, and F5 is what enables it for editing.
        Assert.That(lForm.gbDados.Enabled, [Is].False)

        lForm.ProcessaEvento(Keys.F5)
        Assert.That(lForm.gbDados.Enabled, [Is].True)
        lForm.txtNome.Text = "Joao da Silva"
        lForm.txtFone.Text = "54 99999-0000"
        ' The document is the one field not retyped, and it must come back unchanged after the
        ' save.
        Assert.That(Mensagens(Sub() lForm.ProcessaEvento(Keys.F3)), [Is].EqualTo({"Confirma dados?"}))

        Dim lCliente As Recordset = LeCliente(5)
        Assert.That(lCliente!Nome, [Is].EqualTo("JOAO DA SILVA"))
        Assert.That(lCliente!Fone, [Is].EqualTo("54 99999-0000"))
        Assert.That(lCliente!Documento, [Is].EqualTo("11.222.333/0001-81"))
        ' With pbVemBuscar set, the save starts pickup order 1 and leaves the delivery number at
        ' 0.
        Assert.That(pbComandaVemBuscar, [Is].EqualTo(1))
        Assert.That(pbComandaTeleEntrega, [Is].EqualTo(0))
        Assert.That(pbClienteComandaTeleEntregaVemBuscar, [Is].EqualTo(5))

        ' The same writer used for delivery is expected to fill ComandaVemBuscar when a pickup
        ' order is open.
        GravaComandaTeleEntregaVemBuscar()
        Dim lPedido As New Recordset
        lPedido.OpenService("SELECT * FROM ComandaVemBuscar", "ComandaVemBuscar", "GERAL")
        Assert.That(lPedido.RecordCount, [Is].EqualTo(1))
        Assert.That(lPedido!ComandaVemBuscar, [Is].EqualTo(1))
        Assert.That(lPedido!Cliente, [Is].EqualTo(5))
    End Sub

    ''' <summary>Raises byTecla's KeyDown on byControle, as a key pressed there (the form's own wiring runs).</summary>
    Private Shared Sub Tecla(byControle As Control, byTecla As Keys)
        ' OnKeyDown is protected, hence the reflection lookup with NonPublic and Instance. Its
        ' single argument is the KeyEventArgs wrapped in the array.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(byControle, {New KeyEventArgs(byTecla)})
    End Sub

    <Test>
    Public Sub CpfDigitadoAchaOClienteECnpjNovoAbreCadastro()
        PreparaCadastro()
        Grava("Forcli", False, "Codigo", 7, "Nome", "CARLA", "TipoDocumento", 2, "Documento", "529.982.247-25", "UF", "RS")
        Dim lForm As FrmCliente = AbreCliente()

        ' The formatted form of these eleven digits, 529.982.247-25, is customer 7's document. The
        ' form is expected to load customer 7 with its data locked.
        lForm.txtCodigo.Text = "52998224725"
        Tecla(lForm.txtCodigo, Keys.Enter)
        Assert.That(lForm.txtCodigo.Text, [Is].EqualTo("7"))
        Assert.That(lForm.txtNome.Text, [Is].EqualTo("CARLA"))
        Assert.That(lForm.gbDados.Enabled, [Is].False)

        ' A CNPJ no customer has: a new customer with it, typed as a CNPJ.
        lForm.txtCodigo.Text = "11222333000181"
        ' These fourteen digits match no customer. The expected code 1, although customer 7
        ' exists, shows that the new code is not simply the largest code plus one.
        Tecla(lForm.txtCodigo, Keys.Enter)
        Assert.That(lForm.gbDados.Enabled, [Is].True)
        Assert.That(lForm.txtCodigo.Text, [Is].EqualTo("1"))
        Assert.That(lForm.cmbTipoDocumento.Text, [Is].EqualTo("1 - CNPJ"))
        Assert.That(lForm.txtDocumento.Text, [Is].EqualTo("11.222.333/0001-81"))
        ' The mask follows the type change to the CNPJ pattern of 14 digit places, which lays the
        ' digits out as 11.222.333/0001-81.
        Assert.That(lForm.txtDocumento.Mascara, [Is].EqualTo("__.___.___/____-__"))
        ' The form is closed unsaved so it does not linger into the next test.
        lForm.Close()
    End Sub

    <Test>
    Public Sub EnderecosDeEntregaIncluidoAlteradoEExcluido()
        PreparaCadastro()
        Grava("Forcli", False, "Codigo", 9, "Nome", "PAULO", "TipoDocumento", 2, "CEP", "95020-000", "UF", "RS", "Fone", "5432221111")

        ' Added as FrmCliente's Incluir opens it: from the customer's CEP and phone.
        Dim lEndereco As New FrmEndereco With {.pbForcliCodigo = 9, .pbTipo = "N", .pbCep = "95020-000", .pbFone = "5432221111", .pbTipoDocumento = 2}
        lEndereco.Show()
        System.Windows.Forms.Application.DoEvents()
        Assert.That(lEndereco.txtCEP.Text, [Is].EqualTo("95020-000"))
        lEndereco.txtNome.Text = "Trabalho"
        lEndereco.txtEndereco.Text = "Rua Pinheiro Machado"
        lEndereco.txtNumeroEndereco.Text = "500"
        ' The city box gets the code of the Cidade row written in PreparaCadastro, and it reads
        ' back as CodigoCidade.
        lEndereco.txtCidade.Text = "4305108"
        ' PerformClick raises the OK button's Click as a user's click would. The form being
        ' disposed afterwards shows that the address was accepted.
        lEndereco.cmdOK.PerformClick()
        Assert.That(lEndereco.IsDisposed, [Is].True)

        Dim lForm As FrmCliente = AbreCliente("9")
        ' PRINCIPAL is listed first even though Endereco holds only the added row, as the count
        ' below shows. The new address follows, upper-cased.
        Assert.That(lForm.cmbEndereco.Items.Cast(Of Object), [Is].EqualTo({"PRINCIPAL", "TRABALHO"}))
        ' The code combo runs parallel to cmbEndereco, so its item 1 is TRABALHO's code.
        Dim lCodigo As Integer = lForm.cmbEnderecoEntregaCODIGO.Items(1)

        ' Changed as Alterar opens it: the row is read and written back.
        lEndereco = New FrmEndereco With {.pbForcliCodigo = 9, .pbTipo = "A", .pbCodigoEndereco = lCodigo}
        lEndereco.Show()
        System.Windows.Forms.Application.DoEvents()
        Assert.That(lEndereco.txtEndereco.Text, [Is].EqualTo("RUA PINHEIRO MACHADO"))
        lEndereco.txtNumeroEndereco.Text = "510"
        lEndereco.cmdOK.PerformClick()
        Dim lRs As New Recordset
        lRs.OpenService("SELECT * FROM Endereco WHERE Forcli = 9", "Endereco", "GERAL")
        ' There is still one row, so the change rewrote the same address. The city code and phone,
        ' given only when it was added, survive the change.
        Assert.That(lRs.RecordCount, [Is].EqualTo(1))
        Assert.That(lRs!NumeroEndereco, [Is].EqualTo("510"))
        Assert.That(lRs!CodigoCidade, [Is].EqualTo(4305108))
        Assert.That(lRs!Fone, [Is].EqualTo("5432221111"))

        ' The main address is the customer's own: never deleted here.
        lForm.cmbEndereco.SelectedIndex = 0
        ' The refusal is the only message, with no confirmation asked, and the row count stays at
        ' 1.
        Assert.That(Mensagens(Sub() lForm.cmdExcluir.PerformClick()), [Is].EqualTo({"Não permitido excluir endereço principal!"}))
        lRs.OpenService("SELECT * FROM Endereco WHERE Forcli = 9", "Endereco", "GERAL")
        Assert.That(lRs.RecordCount, [Is].EqualTo(1))

        ' Selecting index 1 is expected to move the code combo to the same index, as its Text
        ' shows.
        lForm.cmbEndereco.SelectedIndex = 1
        Assert.That(lForm.cmbEnderecoEntregaCODIGO.Text, [Is].EqualTo(lCodigo.ToString))
        ' This time the confirmation names the address. Once answered, the row is deleted and the
        ' list drops back to PRINCIPAL alone.
        Assert.That(Mensagens(Sub() lForm.cmdExcluir.PerformClick()), [Is].EqualTo({"Excluir TRABALHO?"}))
        lRs.OpenService("SELECT * FROM Endereco WHERE Forcli = 9", "Endereco", "GERAL")
        Assert.That(lRs.EOF, [Is].True)
        Assert.That(lForm.cmbEndereco.Items.Count, [Is].EqualTo(1))
        lForm.Close()
    End Sub

    <Test>
    Public Sub ItensMarcadosDoHistoricoEntramNoNovoPedido()
        PreparaCadastro()
        ' The observation tables are emptied as well, since this test writes to them and counts
        ' their rows.
        ServicoLocal.Limpar("ComandaItemObservacao", "TouchObservacao")
        Grava("Forcli", False, "Codigo", 11, "Nome", "RITA", "TipoDocumento", 2, "UF", "RS")
        Grava("TouchObservacao", False, "Codigo", 3, "Nome", "BORDA RECHEADA", "Valor", 4.5)
        ' Observation 3, worth 4.5, is attached to past item 900 through ControleComanda.
        Grava("ComandaItemObservacao", False, "Controle", 50, "ControleComanda", 900, "ObservacaoCodigo", 3, "Tipo", 1, "Qtde", 1)
        Dim lForm As FrmCliente = AbreCliente("11")

        ' The rows AtualizaGrid reads from the customer's past orders.
        Dim lHistorico As New DataTable
        For Each lColuna As String In {"Controle", "Data", "Produto", "ProdutoNome", "Quantidade", "ValorTotal", "ExPrecoVenda", "BalancaTipo"}
            ' Data, ProdutoNome and BalancaTipo are text columns, and every other column is
            ' Double.
            lHistorico.Columns.Add(lColuna, If(lColuna = "Data" OrElse lColuna.EndsWith("Nome") OrElse lColuna = "BalancaTipo", GetType(String), GetType(Double)))
        Next
        ' Item 900 is two pizzas at 30 with the filling, and its total of 69 equals 2 × (30 +
        ' 4.5). Item 901 is 0.5 kg of salad at 40 a kilo, weighed (P). Item 902, a drink, is never
        ' ticked.
        lHistorico.Rows.Add(900, "10/12/26 20:00", 10, "PIZZA (BORDA RECHEADA)", 2, 69, 30, "")
        lHistorico.Rows.Add(901, "10/12/26 20:00", 20, "SALADA", 0.5, 20, 40, "P")
        lHistorico.Rows.Add(902, "10/12/26 20:00", 30, "REFRIGERANTE", 1, 8, 8, "")
        lForm.grd.DataSource = lHistorico.DefaultView
        System.Windows.Forms.Application.DoEvents()
        ' Only rows 0 and 1 are ticked in Selecao, so the drink must not reach the order.
        lForm.grd.Rows(0).Cells("Selecao").Value = True
        lForm.grd.Rows(1).Cells("Selecao").Value = True

        ' No message is expected: F3 goes straight to delivery order 1 for customer 11.
        Assert.That(Mensagens(Sub() lForm.ProcessaEvento(Keys.F3)), [Is].Empty)
        Assert.That(pbComandaTeleEntrega, [Is].EqualTo(1))

        Dim lItens As New Recordset
        lItens.OpenService("SELECT * FROM Comanda WHERE Comanda = 1 ORDER BY Produto", "Comanda", "GERAL")
        Assert.That(lItens.RecordCount, [Is].EqualTo(2))
        Assert.That(lItens!Produto, [Is].EqualTo(10))
        Assert.That(lItens!Quantidade, [Is].EqualTo(2))
        ' The unit value expected is the ExPrecoVenda of 30, not the 69 / 2 taken from ValorTotal,
        ' which includes the filling.
        Assert.That(lItens!ValorUnitario, [Is].EqualTo(30))
        Dim lControle As Long = lItens!Controle
        lItens.MoveNext()
        ' Weighed (P): the unit value is the weight times the price per kilo.
        Assert.That(lItens!Produto, [Is].EqualTo(20))
        ' For the salad, 0.5 kg × 40 gives 20.
        Assert.That(lItens!ValorUnitario, [Is].EqualTo(20))

        Dim lObs As New Recordset
        ' The observation is sought under the new pizza row's Controle, not 900, so it must have
        ' been copied to the new item. Its value of 4.5 comes from TouchObservacao 3.
        lObs.OpenService("SELECT * FROM ComandaItemObservacao WHERE ControleComanda = " & lControle, "ComandaItemObservacao", "GERAL")
        Assert.That(lObs.RecordCount, [Is].EqualTo(1))
        Assert.That(lObs!ObservacaoCodigo, [Is].EqualTo(3))
        Assert.That(lObs!ValorSomSub, [Is].EqualTo(4.5))
    End Sub

    <Test>
    Public Sub TeclasDeAtalhoDoClienteF2IniciaNovoCliente()
        PreparaCadastro()
        Dim lForm As FrmCliente = AbreCliente()

        ' What F1 opens: the shortcut list of the customer form.
        frmTeclasAtalhoClasse = New FrmTeclasAtalho With {.pbNomeTela = lForm.Name}
        frmTeclasAtalhoClasse.Show()
        System.Windows.Forms.Application.DoEvents()
        ' OnActivated is protected, so it is invoked by reflection, and the tree is checked right
        ' after it.
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmTeclasAtalhoClasse, {EventArgs.Empty})
        ' The node Names are the key names, in this order, with no F4.
        Assert.That(frmTeclasAtalhoClasse.tvMenu.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name), [Is].EqualTo({"F1", "F2", "F3", "F5", "ESC"}))

        ' F2 pressed on the tree is expected to close the list and start a new customer on the
        ' customer form: data enabled and code 1 on the emptied table.
        Tecla(frmTeclasAtalhoClasse.tvMenu, Keys.F2)
        Assert.That(frmTeclasAtalhoClasse.IsDisposed, [Is].True)
        Assert.That(lForm.gbDados.Enabled, [Is].True)
        Assert.That(lForm.txtCodigo.Text, [Is].EqualTo("1"))
        ' The form is closed here so it does not stay open into the next test.
        lForm.Close()
    End Sub
End Class
