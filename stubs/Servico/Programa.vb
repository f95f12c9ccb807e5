' Stand-in for the server behind servico.svc (SQL Server and the real service can't be had here).
Imports System.IO
Imports System.ServiceModel

''' <summary>Hosts the stand-in: mono Servico.exe &lt;port&gt; [data folder].</summary>
Public Class Programa

    ''' <summary>
    ''' Opens the service at http://127.0.0.1:&lt;porta&gt;/servico.svc over BasicHttpBinding,
    ''' keeping one SQLite file per database in pastaDados. The caller closes the returned host.
    ''' </summary>
    Public Shared Function Iniciar(porta As Integer, pastaDados As String) As ServiceHost
        Dim binding As New BasicHttpBinding()
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.MaxBufferSize = Integer.MaxValue
        binding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        binding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        ' Exact: Mono then listens on 127.0.0.1 only (by default it takes every interface), and the
        ' client must address the host as 127.0.0.1, not localhost.
        binding.HostNameComparisonMode = HostNameComparisonMode.Exact
        If String.IsNullOrEmpty(pastaDados) Then pastaDados = PastaPadrao()
        ' ServicoBanco's ServiceBehavior sets IncludeExceptionDetailInFaults, so an SQL error
        ' reaches the client as a fault with its message.
        Dim host As New ServiceHost(New ServicoBanco(pastaDados))
        host.AddServiceEndpoint(GetType(IServico), binding, New Uri("http://127.0.0.1:" & porta & "/servico.svc"))
        host.Open()
        Return host
    End Function

    ''' <summary>The folder "dados" beside Servico.exe.</summary>
    Public Shared Function PastaPadrao() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dados")
    End Function

    Public Shared Function Main(args As String()) As Integer
        Dim porta As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), porta) Then
            Console.Error.WriteLine("uso: mono Servico.exe <porta> [pasta de dados]")
            Return 2
        End If
        Dim pasta = If(args.Length > 1, args(1), PastaPadrao())
        Dim host = Iniciar(porta, pasta)
        Console.WriteLine("Servico ouvindo em http://127.0.0.1:" & porta & "/servico.svc (dados em " & Path.GetFullPath(pasta) & "); Enter encerra.")
        ' Without a console (stdin closed) run until the process is stopped.
        If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        host.Close()
        Return 0
    End Function
End Class
