Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The supervisor password that cancelling an item or a comanda asks for (FrmSenha): its checks,
''' called as its OK button calls them, without showing the form.
''' </summary>
<TestFixture>
Public Class SenhaTests
    Private fSenha As FrmSenha

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("Operador", "LogDranolix", "Empresa")
        ExecuteService("INSERT INTO Empresa (Codigo) VALUES (1)", "GERAL", Guid.NewGuid, False, False)
        glTblEmpresa.OpenService("SELECT * FROM Empresa", "Empresa", "GERAL")
        GravaOperador(5, "123", New String("1"c, 30))
        GravaOperador(6, "456", New String("1"c, 29) & "0")
        glCommander.Operador = 9
        glOperadorValidado = False
        glCodigoOperadorValidado = ""
    End Sub

    ''' <summary>
    ''' One form for the fixture: under Mono, service calls made after a second FrmSenha was created
    ''' waited for their timeout.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub CriaFormulario()
        fSenha = New FrmSenha With {.pbOBSLog = "Cancelamento da comanda 77"}
    End Sub

    <OneTimeTearDown>
    Public Sub Encerrar()
        fSenha.Dispose()
    End Sub

    Private Sub GravaOperador(byCodigo As Integer, bySenha As String, byPermitir As String)
        Dim lRs As New Recordset
        lRs.Add("Codigo", byCodigo, Recordset.TP.Numerico)
        lRs.Add("Nome", "Operador " & byCodigo, Recordset.TP.Texto)
        lRs.Add("Senha", bySenha, Recordset.TP.Texto)
        lRs.Add("PERMITIR", byPermitir, Recordset.TP.Texto)
        Assert.That(ExecuteService("INSERT INTO Operador " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False), [Is].True)
    End Sub

    ''' <summary>Runs byValidacao, answering the message box it shows as the operator would; gives its text.</summary>
    Private Function RespondeMensagem(byValidacao As Action) As String
        Dim lTexto As String = Nothing
        Dim lTimer As New Timer With {.Interval = 200}
        AddHandler lTimer.Tick, Sub()
                                    For Each lForm As Form In System.Windows.Forms.Application.OpenForms
                                        If lForm IsNot fSenha Then
                                            lTexto = TextoDaMensagem(lForm)
                                            lTimer.Stop()
                                            lForm.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        lTimer.Start()
        byValidacao()
        lTimer.Dispose()
        Return lTexto
    End Function

    ''' <summary>The texts of a message box form (Mono draws its message: it is in no control).</summary>
    Private Shared Function TextoDaMensagem(byForm As Form) As String
        Dim lCampos = byForm.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return String.Join(" ", lCampos.Where(Function(c) c.FieldType Is GetType(String)).Select(Function(c) CStr(c.GetValue(byForm))))
    End Function

    Private Function LogsGravados() As Recordset
        Dim lRs As New Recordset
        lRs.OpenService("SELECT Obs, OperadorAlt FROM LogDranolix", "LogDranolix", "GERAL", False, False)
        Return lRs
    End Function

    <Test>
    Public Sub SenhaCertaComPermissaoValidaERegistra()
        fSenha.txtOperador.Text = "5"
        fSenha.txtSenha.Text = "123"

        fSenha.ValidaLogin()

        Assert.That(glOperadorValidado, [Is].True)
        Assert.That(glCodigoOperadorValidado, [Is].EqualTo("5"))
        Dim lLog As Recordset = LogsGravados()
        Assert.That(lLog.RecordCount, [Is].EqualTo(1))
        Assert.That(lLog.Fields("Obs"), [Is].EqualTo("Cancelamento da comanda 77"))
        ' The entry names the supervisor who authorised it.
        Assert.That(lLog.Fields("OperadorAlt"), [Is].EqualTo(5))
    End Sub

    <Test>
    Public Sub CrachaDe12CaracteresSoSeSeparaComDigitos()
        Dim lSaida As MethodInfo = GetType(FrmSenha).GetMethod("TxtOperador_LostFocus", BindingFlags.NonPublic Or BindingFlags.Instance)

        ' The badge: password digits at odd positions, operator digits at even ones.
        fSenha.txtOperador.Text = "000000102035"
        fSenha.txtSenha.Text = ""
        lSaida.Invoke(fSenha, {fSenha.txtOperador, EventArgs.Empty})
        Assert.That(fSenha.txtOperador.Text, [Is].EqualTo("5"))
        Assert.That(fSenha.txtSenha.Text, [Is].EqualTo("123"))

        ' Not a badge: the entry stays as typed.
        fSenha.txtOperador.Text = "1a2b3c4d5e6f"
        lSaida.Invoke(fSenha, {fSenha.txtOperador, EventArgs.Empty})
        Assert.That(fSenha.txtOperador.Text, [Is].EqualTo("1a2b3c4d5e6f"))
    End Sub

    <Test>
    Public Sub SenhaErradaSemPermissaoOuOperadorLogadoNaoValidam()
        fSenha.txtOperador.Text = "5"
        fSenha.txtSenha.Text = "999"
        Assert.That(RespondeMensagem(AddressOf fSenha.ValidaLogin), Does.Contain("Senha Inválida"))
        Assert.That(glOperadorValidado, [Is].False)

        fSenha.txtOperador.Text = "6"
        fSenha.txtSenha.Text = "456"
        Assert.That(RespondeMensagem(AddressOf fSenha.ValidaLogin), Does.Contain("não tem permissão"))
        Assert.That(glOperadorValidado, [Is].False)

        ' The operator logged in cannot authorise himself.
        Assert.That(RespondeMensagem(Sub() fSenha.LogValidarOperador("CANCELAR ITEM", 9, "")), Does.Contain("está logado"))

        Assert.That(LogsGravados().RecordCount, [Is].EqualTo(0))
    End Sub
End Class
