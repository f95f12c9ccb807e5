Imports System.Windows.Forms

''' <summary>
''' The list search (Pesquisa.MontaListaSQL, FrmPesquisa): a list of ListaPesquisa shown, searched
''' and a row chosen as the operator would, through a timer acting on the open form.
''' </summary>
<TestFixture>
Public Class PesquisaTests

    <SetUp>
    Public Sub Preparar()
        ' A form would otherwise put its synchronization context on the test thread, where the
        ' service client's replies would wait for a message loop that never runs.
        WindowsFormsSynchronizationContext.AutoInstall = False
        ServicoLocal.Limpar("ListaPesquisa", "ListaPesquisaItem", "Cidade", "EntradaPadrao")
        glListaPesquisaLikeAtivo = False

        Grava("ListaPesquisa", False, "Codigo", 1, "NomeLista", "cidade", "Titulo", "Cidades", "[From]", "Cidade", "[Where]", "Cidade.UF = 'RS'", "[Order]", "Nome", "PesquisarPor", "Nome")
        Grava("ListaPesquisaItem", False, "CodigoLista", 1, "Ordem", 1, "Numero", 1, "Decimais", "0", "Descricao", "Código", "Tamanho", 90, "Campo", "Codigo")
        Grava("ListaPesquisaItem", False, "CodigoLista", 1, "Ordem", 2, "Numero", 0, "Descricao", "Nome", "Tamanho", 300, "Campo", "Nome")
        Grava("Cidade", False, "Codigo", 1, "Nome", "Porto Alegre", "UF", "RS")
        Grava("Cidade", False, "Codigo", 2, "Nome", "Canoas", "UF", "RS")
        Grava("Cidade", False, "Codigo", 3, "Nome", "Porto Velho", "UF", "RO")
        Grava("Cidade", False, "Codigo", 4, "Nome", "Portão", "UF", "RS")
    End Sub

    ''' <summary>Runs byAcao on the first open form of type T once the modal loop runs.</summary>
    Private Shared Function AgeNoFormulario(Of T As Form)(byAcao As Action(Of T)) As Timer
        Dim lTimer As New Timer With {.Interval = 200}
        AddHandler lTimer.Tick, Sub()
                                    For Each lForm As Form In System.Windows.Forms.Application.OpenForms
                                        If TypeOf lForm Is T Then
                                            lTimer.Stop()
                                            Try
                                                byAcao(lForm)
                                            Catch ex As Exception
                                                ' The form closes, so that the test fails instead of waiting.
                                                lForm.Close()
                                                Assert.Fail(ex.ToString)
                                            End Try
                                            Exit For
                                        End If
                                    Next
                                End Sub
        lTimer.Start()
        Return lTimer
    End Function

    Private Shared Function Nomes(byForm As FrmPesquisa) As String
        Return String.Join(",", byForm.grdLista.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
    End Function

    <Test>
    Public Sub ProcuraNaListaEEscolheUmaLinha()
        Dim lVistos As New List(Of String)
        Dim lPesquisa As New Pesquisa

        Using lTimer As Timer = AgeNoFormulario(Of FrmPesquisa)(
            Sub(f)
                lVistos.Add(f.Text & "|" & f.grdLista.Columns(0).HeaderText & "|" & f.grdLista.Columns(1).HeaderText & "|" & Nomes(f))
                ' Without LIKE the name must start with the text.
                f.Text1.Text = "Porto"
                lVistos.Add(f.ExecutaComando() & "|" & Nomes(f))
                f.Text1.Text = "Alegre"
                lVistos.Add(f.ExecutaComando() & "|" & Nomes(f))
                ' The touch entry: the command bar's text is searched, and it closes on rows found.
                f.pbPesquisa.glLike = True
                f.cmdProcurar.PerformClick()
                Dim lComando As FrmPesquisaComando = System.Windows.Forms.Application.OpenForms.OfType(Of FrmPesquisaComando).First
                lComando.txtProcura.Text = "Port"
                lComando.cmdExecutar.PerformClick()
                lVistos.Add(lComando.IsDisposed & "|" & f.Text1.Text & "|" & Nomes(f))
                f.grdLista.CurrentCell = f.grdLista.Rows(1).Cells(0)
                f.cmdOK.PerformClick()
            End Sub)
            Assert.That(lPesquisa.MontaListaSQL("cidade"), [Is].True)
        End Using

        Assert.That(lVistos, [Is].EqualTo({"Cidades|Código|Nome|Canoas,Porto Alegre,Portão",
                                            "True|Porto Alegre",
                                            "False|",
                                            "True|Port|Porto Alegre,Portão"}))
        Assert.That(lPesquisa.glCodigo, [Is].EqualTo("4"))
    End Sub

    <Test>
    Public Sub ListaFechadaOuInexistenteNaoDaCodigo()
        Dim lPesquisa As New Pesquisa
        Using lTimer As Timer = AgeNoFormulario(Of FrmPesquisa)(Sub(f) f.cmdFechar.PerformClick())
            Assert.That(lPesquisa.MontaListaSQL("cidade"), [Is].False)
        End Using
        Assert.That(lPesquisa.glCodigo, [Is].Null.Or.Empty)

        ' The list's name is missing from ListaPesquisa: a message box says so.
        Dim lMensagem As Boolean
        Dim lTimerMensagem As New Timer With {.Interval = 200}
        AddHandler lTimerMensagem.Tick, Sub()
                                            For Each lForm As Form In System.Windows.Forms.Application.OpenForms
                                                lTimerMensagem.Stop()
                                                lMensagem = True
                                                lForm.Close()
                                                Exit For
                                            Next
                                        End Sub
        lTimerMensagem.Start()
        Assert.That(New Pesquisa().MontaListaSQL("produto"), [Is].False)
        lTimerMensagem.Dispose()
        Assert.That(lMensagem, [Is].True)
    End Sub

    <Test>
    Public Sub ListaDePrecoLevaADataDoParametro()
        Grava("ListaPesquisa", False, "Codigo", 2, "NomeLista", "preco", "Titulo", "Preços", "[From]", "Produto inner join FunctionTabelaListaPreco TLP on TLP.Produto = Produto.Codigo", "PesquisarPor", "Nome")
        Grava("ListaPesquisaItem", False, "CodigoLista", 2, "Ordem", 1, "Numero", 0, "Descricao", "Nome", "Tamanho", 300, "Campo", "Nome")
        glUtilizarTabelaListaPrecoProcessada = False
        Dim lPesquisa As New Pesquisa

        ' The stand-in cannot run the price function: its message box, then the list, are closed.
        Dim lTimer As New Timer With {.Interval = 200}
        AddHandler lTimer.Tick, Sub()
                                    For Each lForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
                                        lForm.Close()
                                    Next
                                End Sub
        lTimer.Start()
        Assert.That(lPesquisa.MontaListaSQL("preco", "", "", "1", "2025-03-15"), [Is].False)
        lTimer.Dispose()
        Assert.That(lPesquisa.mSelect, [Does].Contain("dbo.TabelaListaPreco(1, '03/15/2025',0,0) TLP"))
    End Sub
End Class
