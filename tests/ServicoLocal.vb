Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel

''' <summary>
''' Hosts the stand-in service on 127.0.0.1 for the whole test run, with an empty database in a
''' temporary folder, and points the program's client at it the way FrmLogin does (CarregarURL).
''' </summary>
<SetUpFixture>
Public Class ServicoLocal
    Private fHost As ServiceHost
    Private fPasta As String
    Public Shared Property URL As String

    <OneTimeSetUp>
    Public Sub Iniciar()
        Dim lLivre As New TcpListener(IPAddress.Loopback, 0)
        lLivre.Start()
        Dim lPorta As Integer = CType(lLivre.LocalEndpoint, IPEndPoint).Port
        lLivre.Stop()
        ' The service answers in this process: a form's synchronization context on the test thread
        ' would make the client wait for a message loop that never runs.
        System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        RegistraContratoNoMono()
        fPasta = Path.Combine(Path.GetTempPath(), "ttv-testes-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(fPasta)
        fHost = Servico.Programa.Iniciar(lPorta, fPasta)
        URL = "http://127.0.0.1:" & lPorta
        glCommander.URL = URL
        glCommander.Path = fPasta
        CarregarURL(URL & "/servico.svc")
    End Sub

    ''' <summary>
    ''' Mono finds the client endpoint's contract by reading every type of every loaded assembly, and
    ''' the program's assembly holds WPF types that Mono cannot load; so the test process names the
    ''' contract type for it, as .NET Framework finds it by itself.
    ''' </summary>
    Private Shared Sub RegistraContratoNoMono()
        Dim lAssembly As Reflection.Assembly = GetType(ServiceHost).Assembly
        Dim lConfigUtil As Type = lAssembly.GetType("System.ServiceModel.Configuration.ConfigUtil")
        Dim lTipo As Type = lAssembly.GetType("System.ServiceModel.Configuration.NamedConfigType")
        If lConfigUtil Is Nothing OrElse lTipo Is Nothing Then Return
        Dim lItem As Object = Activator.CreateInstance(lTipo)
        lTipo.GetProperty("Name").SetValue(lItem, "CompumateServico.IServico")
        lTipo.GetProperty("Type").SetValue(lItem, GetType(CompumateServico.IServico))
        lTipo.GetProperty("Category").SetValue(lItem, 1)
        Dim lLista As Object = lConfigUtil.GetField("cached_named_config_types", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        lLista.Add(lItem)
    End Sub

    <OneTimeTearDown>
    Public Sub Encerrar()
        fHost.Close()
        Try
            Directory.Delete(fPasta, True)
        Catch
        End Try
    End Sub

    ''' <summary>Empties the tables a test writes, so each test starts from its own rows.</summary>
    Public Shared Sub Limpar(ParamArray byTabelas As String())
        For Each lTabela As String In byTabelas
            ExecuteService("DELETE FROM " & lTabela, "GERAL", Guid.NewGuid, False, False)
        Next
    End Sub
End Class

''' <summary>Rows the tests write and read, with the program's own calls.</summary>
Friend Module Linhas
    ''' <summary>Inserts a row: byCampos are pairs of column and value (texts quoted, numbers as numbers).</summary>
    Public Function Grava(byTabela As String, byControle As Boolean, ParamArray byCampos() As Object) As Long
        Dim lRs As New Recordset
        If byControle Then lRs.Add("Controle", "@Controle", Recordset.TP.SemAspas)
        For i As Integer = 0 To byCampos.Length - 1 Step 2
            lRs.Add(CStr(byCampos(i)), byCampos(i + 1), If(TypeOf byCampos(i + 1) Is String, Recordset.TP.Texto, Recordset.TP.Numerico))
        Next
        Dim lID As Long = ExecuteServiceID("INSERT INTO " & byTabela & " " & lRs.Insert(), "GERAL", Guid.NewGuid, False, False)
        Assert.That(lID, [Is].GreaterThan(0), byTabela)
        Return lID
    End Function

    ''' <summary>The first column of the first row of bySql.</summary>
    Public Function Le(bySql As String) As Object
        Dim lRs As New Recordset
        Assert.That(lRs.OpenService(bySql, "X", "GERAL", False, False), [Is].True, bySql)
        Assert.That(lRs.EOF, [Is].False, bySql)
        Return lRs.DataTable.Rows(0)(0)
    End Function
End Module
