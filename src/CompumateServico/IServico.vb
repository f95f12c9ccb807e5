' Declares the WCF service contract that a client proxy uses to call the remote service. Its
' operations send query or command text, or compressed bytes, along with table and database names,
' and others upload results, move file bytes and print. Each operation appears twice: as a
' blocking method, and as a Task-returning Async method bound to the same Action and ReplyAction.
' Both forms reach one service operation, and the caller picks the calling style. No operation is
' marked one-way, so even the Sub operations wait for a reply and receive service faults.
Option Strict On

Imports System.ServiceModel
Imports System.Threading

Namespace CompumateServico
    ''' <summary>
    ''' ConfigurationName is the contract name that an endpoint in the application configuration
    ''' must use for a client to be built for this interface. Renaming the interface does not change
    ''' it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    <ServiceContractAttribute(ConfigurationName:="CompumateServico.IServico")> _
    Public Interface IServico

        ''' <summary>
        ''' Takes and returns single wrapper objects instead of separate parameters, and has no
        ''' credential parameters of its own.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenClientPage", ReplyAction:="http://tempuri.org/IServico/OpenClientPageResponse")> _
        Function OpenClientPage(ByVal request As OpenClientPageRequest) As OpenClientPageResponse

        ''' <summary>
        ''' Shares the Action of OpenClientPage, so it reaches the same service operation and only
        ''' the calling style differs.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenClientPage", ReplyAction:="http://tempuri.org/IServico/OpenClientPageResponse")> _
        Function OpenClientPageAsync(ByVal request As OpenClientPageRequest) As System.Threading.Tasks.Task(Of OpenClientPageResponse)

        ''' <summary>
        ''' Every parameter becomes an element of the request message, so names and types must match
        ''' the service side. The byte array returned is produced entirely by the service.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenClient", ReplyAction:="http://tempuri.org/IServico/OpenClientResponse")> _
        Function OpenClient(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Byte()

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenClient", ReplyAction:="http://tempuri.org/IServico/OpenClientResponse")> _
        Function OpenClientAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Byte())

        ''' <summary>
        ''' Takes the same eight inputs as OpenClient but returns nothing. The only signal the
        ''' caller gets is that the call completed without a fault.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClient", ReplyAction:="http://tempuri.org/IServico/ExecuteClientResponse")> _
        Sub ExecuteClient(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer)

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClient", ReplyAction:="http://tempuri.org/IServico/ExecuteClientResponse")> _
        Function ExecuteClientAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task

        ''' <summary>
        ''' Sends the byCompressSource bytes where ExecuteClient sends bySql text. The bytes must be
        ''' in whatever form the service expects.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientCompress", ReplyAction:="http://tempuri.org/IServico/ExecuteClientCompressResponse")> _
        Sub ExecuteClientCompress(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource As Byte(), ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer)

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientCompress", ReplyAction:="http://tempuri.org/IServico/ExecuteClientCompressResponse")> _
        Function ExecuteClientCompressAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource As Byte(), ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task

        ''' <summary>
        ''' Compressed counterpart of ExecuteClientID, returning the Long that the service produces.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientIDCompress", ReplyAction:="http://tempuri.org/IServico/ExecuteClientIDCompressResponse")> _
        Function ExecuteClientIDCompress(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource As Byte(), ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Long

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientIDCompress", ReplyAction:="http://tempuri.org/IServico/ExecuteClientIDCompressResponse")> _
        Function ExecuteClientIDCompressAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource As Byte(), ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Long)

        ''' <summary>
        ''' Same eight inputs as ExecuteClient, but waits for a Long from the service.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientID", ReplyAction:="http://tempuri.org/IServico/ExecuteClientIDResponse")> _
        Function ExecuteClientID(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Long

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteClientID", ReplyAction:="http://tempuri.org/IServico/ExecuteClientIDResponse")> _
        Function ExecuteClientIDAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Long)

        ''' <summary>
        ''' Takes only credentials, text and a table name, with no key, Guid, database or timeout.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenServer", ReplyAction:="http://tempuri.org/IServico/OpenServerResponse")> _
        Function OpenServer(ByVal userName As String, ByVal password As String, ByVal bySql As String, ByVal byTabela As String) As Byte()

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/OpenServer", ReplyAction:="http://tempuri.org/IServico/OpenServerResponse")> _
        Function OpenServerAsync(ByVal userName As String, ByVal password As String, ByVal bySql As String, ByVal byTabela As String) As System.Threading.Tasks.Task(Of Byte())

        ''' <summary>
        ''' Uses the same byGuid and byKey parameter names as the client operations, and uploads a
        ''' byte array together with a row count typed as Long.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/PutServer", ReplyAction:="http://tempuri.org/IServico/PutServerResponse")> _
        Sub PutServer(ByVal userName As String, ByVal password As String, ByVal byGuid As System.Guid, ByVal byKey As Integer, ByVal byRetorno As Byte(), ByVal byRowCount As Long)

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/PutServer", ReplyAction:="http://tempuri.org/IServico/PutServerResponse")> _
        Function PutServerAsync(ByVal userName As String, ByVal password As String, ByVal byGuid As System.Guid, ByVal byKey As Integer, ByVal byRetorno As Byte(), ByVal byRowCount As Long) As System.Threading.Tasks.Task

        ''' <summary>
        ''' Sends one command string with credentials and returns nothing.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteServer", ReplyAction:="http://tempuri.org/IServico/ExecuteServerResponse")> _
        Sub ExecuteServer(ByVal userName As String, ByVal password As String, ByVal byComando As String)

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ExecuteServer", ReplyAction:="http://tempuri.org/IServico/ExecuteServerResponse")> _
        Function ExecuteServerAsync(ByVal userName As String, ByVal password As String, ByVal byComando As String) As System.Threading.Tasks.Task

        ''' <summary>
        ''' The path travels as plain text and is used by the service, not resolved on the calling
        ''' machine.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/WriteAllBytes", ReplyAction:="http://tempuri.org/IServico/WriteAllBytesResponse")> _
        Sub WriteAllBytes(ByVal userName As String, ByVal password As String, ByVal path As String, ByVal bytes As Byte())

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/WriteAllBytes", ReplyAction:="http://tempuri.org/IServico/WriteAllBytesResponse")> _
        Function WriteAllBytesAsync(ByVal userName As String, ByVal password As String, ByVal path As String, ByVal bytes As Byte()) As System.Threading.Tasks.Task

        ''' <summary>
        ''' The whole file comes back in one reply message, so its size is bounded by the message
        ''' size limits of the binding in use.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ReadAllBytes", ReplyAction:="http://tempuri.org/IServico/ReadAllBytesResponse")> _
        Function ReadAllBytes(ByVal userName As String, ByVal password As String, ByVal path As String) As Byte()

        <OperationContractAttribute(Action:="http://tempuri.org/IServico/ReadAllBytes", ReplyAction:="http://tempuri.org/IServico/ReadAllBytesResponse")> _
        Function ReadAllBytesAsync(ByVal userName As String, ByVal password As String, ByVal path As String) As System.Threading.Tasks.Task(Of Byte())

        ''' <summary>
        ''' Besides OpenClientPage, this is the only operation without credentials. It takes a
        ''' target IP and port, the bytes to send and three separate timeouts, and reports the
        ''' outcome as a Boolean.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/Imprimir", ReplyAction:="http://tempuri.org/IServico/ImprimirResponse")> _
        Function Imprimir(ByVal byIP As String, ByVal byPorta As Integer, ByVal byTexto As Byte(), ByVal byConnectTimeOut As Integer, ByVal bySendTimeout As Integer, ByVal byReceiveTimeout As Integer) As Boolean

        ''' <summary>
        ''' Task-based form of Imprimir; awaiting it gives the same Boolean.
        ''' </summary>
        <OperationContractAttribute(Action:="http://tempuri.org/IServico/Imprimir", ReplyAction:="http://tempuri.org/IServico/ImprimirResponse")> _
        Function ImprimirAsync(ByVal byIP As String, ByVal byPorta As Integer, ByVal byTexto As Byte(), ByVal byConnectTimeOut As Integer, ByVal bySendTimeout As Integer, ByVal byReceiveTimeout As Integer) As System.Threading.Tasks.Task(Of Boolean)

    End Interface

End Namespace
