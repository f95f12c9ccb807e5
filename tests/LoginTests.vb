Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The start: FrmLogin's connection check (the address, the service and the test query on Empresa)
''' and the address form FrmCaminho that mends it.
''' </summary>
<TestFixture>
Public Class LoginTests
    ''' <summary>
    ''' Holds the registry's ConexaoURL from before each test, so that Restaurar can put back what
    ''' GravaEnderecoNoFormulario overwrites.
    ''' </summary>
    Private fURLAnterior As String

    <SetUp>
    Public Sub Preparar()
        fURLAnterior = GetSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", "")
        ServicoLocal.Limpar("Empresa")
        ' Empresa gets one row, so the connection check's test query on Empresa has something to
        ' read.
        ExecuteService("INSERT INTO Empresa (Codigo, ChaveInstalacao) VALUES (1, 'CHAVE')", "GERAL", Guid.NewGuid, False, False)
    End Sub

    <TearDown>
    Public Sub Restaurar()
        ' The registry, the client URL and the loaded service address are all reset to
        ' ServicoLocal's, because these tests leave them on a closed port or an empty address.
        SaveSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", fURLAnterior)
        glCommander.URL = ServicoLocal.URL
        CarregarURL(ServicoLocal.URL & "/servico.svc")
    End Sub

    ''' <summary>Types the address into FrmCaminho and presses its OK, as the operator does.</summary>
    Private Sub GravaEnderecoNoFormulario(byURL As String)
        Using lFrm As New FrmCaminho
            ' The form is shown first: a button's PerformClick raises Click only when the button
            ' can be selected.
            lFrm.Show()
            lFrm.txtURL.Text = byURL
            lFrm.cmdOK.PerformClick()
        End Using
    End Sub

    ''' <summary>Runs byAcao, closing each window it opens; gives the names of the windows closed.</summary>
    Private Function FechandoJanelas(byAcao As Action) As List(Of String)
        Dim lFechadas As New List(Of String)
        ' The forms byAcao opens are modal, so their message loop runs this 200 ms tick, and the
        ' tick closes them; otherwise byAcao would never return.
        Dim lTimer As New Timer With {.Interval = 200}
        AddHandler lTimer.Tick, Sub()
                                    ' OpenForms is copied first because closing a form removes it
                                    ' from the collection being enumerated.
                                    For Each lFrm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                        lFechadas.Add(lFrm.GetType.Name)
                                        lFrm.Close()
                                    Next
                                End Sub
        lTimer.Start()
        Try
            byAcao()
        Finally
            ' Stopped in Finally even if byAcao throws, so that no later tick closes another
            ' test's windows.
            lTimer.Stop()
            lTimer.Dispose()
        End Try
        Return lFechadas
    End Function

    <Test>
    Public Sub EnderecoDoFormularioValeNaVerificacaoEAoIniciar()
        GravaEnderecoNoFormulario(ServicoLocal.URL)

        Assert.That(GetSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", ""), [Is].EqualTo(ServicoLocal.URL))
        ' At the next start the login writes Conexao.ini again from the registry, and checks it.
        Dim lIni As String = Path.Combine(glCommander.Path, "Conexao.ini")
        ' Deleting the file first shows that CriaConexaoINI writes it anew.
        File.Delete(lIni)
        FrmLogin.CriaConexaoINI()
        Assert.That(File.ReadAllLines(lIni), [Is].EqualTo({"[SERVICE]", "URL=" & ServicoLocal.URL}))
        ' Emptied so that the address ServicoLocal left in memory cannot make the check pass by
        ' itself.
        glCommander.URL = ""
        Using lLogin As New FrmLogin
            Assert.That(lLogin.ValidarConexao(), [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub EnderecoErradoFalhaEAbreOFormularioDoEndereco()
        ' Port 0 lets the system pick a free port; once the listener stops, nothing listens there,
        ' so any connection to it fails.
        Dim lLivre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        lLivre.Start()
        Dim lPortaFechada As Integer = CType(lLivre.LocalEndpoint, Net.IPEndPoint).Port
        lLivre.Stop()
        GravaEnderecoNoFormulario("http://127.0.0.1:" & lPortaFechada)

        ' Starts True, so the assertion proves that ValidarConexao itself returned False.
        Dim lValida As Boolean = True
        Using lLogin As New FrmLogin
            Dim lFechadas = FechandoJanelas(Sub() lValida = lLogin.ValidarConexao())
            Assert.That(lValida, [Is].False)
            ' Has.Member, because other windows, such as a message box, may be closed too; with an
            ' empty address below, FrmCaminho must be the only one.
            Assert.That(lFechadas, Has.Member("FrmCaminho"))
        End Using
    End Sub

    <Test>
    Public Sub SemEnderecoAbreOFormularioDoEndereco()
        GravaEnderecoNoFormulario("")

        Dim lValida As Boolean = True
        Using lLogin As New FrmLogin
            Dim lFechadas = FechandoJanelas(Sub() lValida = lLogin.ValidarConexao())
            Assert.That(lValida, [Is].False)
            Assert.That(lFechadas, [Is].EqualTo({"FrmCaminho"}))
        End Using
    End Sub
End Class
