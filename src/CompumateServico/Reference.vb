' Client-side WCF proxy for the remote service. ServicoClient forwards every call over the channel
' that ClientBase opens for the IServico contract. The paging call alone travels as a wrapped
' message, built from OpenClientPageRequest and read back from OpenClientPageResponse. The other
' operations send flat parameters (credentials, key, Guid, SQL text or a byte payload, table,
' database, timeout) and return bytes, a Long, a Boolean or nothing. Each synchronous method has
' an Async twin that returns a Task through the same channel.
Namespace CompumateServico
    
    ''' <summary>
    ''' Message contract for the paging call. IsWrapped puts the twelve body members inside a single
    ''' element named OpenClientPage, so that name and the wrapper namespace must match what the
    ''' service expects.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OpenClientPage", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class OpenClientPageRequest
        
        ''' <summary>
        ''' The Order values 0 through 11 fix the sequence of body elements on the wire. Renumbering
        ''' or reordering these fields changes the message the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public userName As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2)>  _
        Public bykey As Integer
        
        ''' <summary>
        ''' The callers in MyExtensions pass a fresh Guid.NewGuid here on each call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3)>  _
        Public byGuid As System.Guid
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4)>  _
        Public bySql As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5)>  _
        Public byTable As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)>  _
        Public byDataBase As String
        
        ''' <summary>
        ''' Sent to the service as given. The callers in MyExtensions always send 0 here and set any
        ''' transport timeout on the binding instead.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7)>  _
        Public byTimeOut As Integer
        
        ''' <summary>
        ''' OpenServicePAGE passes its page and qtde arguments into byPage and byRows; both default
        ''' to 0 there.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8)>  _
        Public byPage As Long
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9)>  _
        Public byRows As Long
        
        ''' <summary>
        ''' Goes out with the request and comes back as OpenClientPageResponse.byRowCount, which
        ''' makes it an in-out value for the paging call.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=10)>  _
        Public byRowCount As Long
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=11)>  _
        Public bySqlCount As String
        
        ''' <summary>
        ''' Leaves every field at its default (Nothing for strings, 0 for numbers, Guid.Empty) so
        ''' the fields can be set one at a time, as the flat OpenClientPage wrapper does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets all twelve body members in one call, taking the arguments in the same order as
        ''' their Order values.
        ''' </summary>
        Public Sub New(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer, ByVal byPage As Long, ByVal byRows As Long, ByVal byRowCount As Long, ByVal bySqlCount As String)
            MyBase.New
            Me.userName = userName
            Me.password = password
            Me.bykey = bykey
            Me.byGuid = byGuid
            Me.bySql = bySql
            Me.byTable = byTable
            Me.byDataBase = byDataBase
            Me.byTimeOut = byTimeOut
            Me.byPage = byPage
            Me.byRows = byRows
            Me.byRowCount = byRowCount
            Me.bySqlCount = bySqlCount
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply contract, wrapped in an element named OpenClientPageResponse. Order 0 carries the page
    ''' bytes and Order 1 the row count.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="OpenClientPageResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class OpenClientPageResponse
        
        ''' <summary>
        ''' MyExtensions passes these bytes through tbl.GetString and then tbl.SetXMLDecompress to
        ''' fill a Recordset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public OpenClientPageResult() As Byte
        
        ''' <summary>
        ''' The flat OpenClientPage wrapper copies this value into the caller's ByRef byRowCount
        ''' argument.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public byRowCount As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal OpenClientPageResult() As Byte, ByVal byRowCount As Long)
            MyBase.New
            Me.OpenClientPageResult = OpenClientPageResult
            Me.byRowCount = byRowCount
        End Sub
    End Class
    
    ''' <summary>
    ''' Typed client in which each member forwards to MyBase.Channel. ClientBase creates that
    ''' channel once and reuses it, so all calls on one instance share it until Close or Abort.
    ''' After the channel faults, later calls on the same instance fail.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServicoClient
        Inherits System.ServiceModel.ClientBase(Of TouchTerminalVenda.CompumateServico.IServico)
        Implements TouchTerminalVenda.CompumateServico.IServico
        
        ''' <summary>
        ''' Takes binding and address from the application configuration's client endpoint for this
        ''' contract. This fails when the configuration has no such endpoint or has more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a client endpoint from configuration by its name.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the binding of the named configuration endpoint but replaces its address with
        ''' remoteAddress.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client from code with no configuration entry. MyExtensions.vb and
        ''' Service.vb use this overload to apply their own timeout and size limits.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Message-contract form of the paging call. EditorBrowsable Advanced hides it from
        ''' ordinary IntelliSense lists, so callers normally reach it through the flat overload
        ''' below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function OpenClientPage(ByVal request As TouchTerminalVenda.CompumateServico.OpenClientPageRequest) As TouchTerminalVenda.CompumateServico.OpenClientPageResponse Implements TouchTerminalVenda.CompumateServico.IServico.OpenClientPage
            Return MyBase.Channel.OpenClientPage(request)
        End Function
        
        ''' <summary>
        ''' Copies each argument into a new OpenClientPageRequest, sends it, and returns the page
        ''' bytes. byRowCount is ByRef: if the caller passes 0 and the reply carries 250, the
        ''' caller's variable holds 250 afterwards.
        ''' </summary>
        Public Function OpenClientPage(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer, ByVal byPage As Long, ByVal byRows As Long, ByRef byRowCount As Long, ByVal bySqlCount As String) As Byte()
            Dim inValue As TouchTerminalVenda.CompumateServico.OpenClientPageRequest = New TouchTerminalVenda.CompumateServico.OpenClientPageRequest()
            inValue.userName = userName
            inValue.password = password
            inValue.bykey = bykey
            inValue.byGuid = byGuid
            inValue.bySql = bySql
            inValue.byTable = byTable
            inValue.byDataBase = byDataBase
            inValue.byTimeOut = byTimeOut
            inValue.byPage = byPage
            inValue.byRows = byRows
            inValue.byRowCount = byRowCount
            inValue.bySqlCount = bySqlCount
            ' Calls the IServico member, which the request overload above implements, so the
            ' request travels through MyBase.Channel.
            Dim retVal As TouchTerminalVenda.CompumateServico.OpenClientPageResponse = CType(Me,TouchTerminalVenda.CompumateServico.IServico).OpenClientPage(inValue)
            ' Runs only after a reply arrives. If the call throws, the caller's byRowCount keeps
            ' the value it passed in.
            byRowCount = retVal.byRowCount
            Return retVal.OpenClientPageResult
        End Function
        
        ''' <summary>
        ''' Task-based form of the message call. This form has no ByRef copy-back, so byRowCount
        ''' must be read from the completed task's response.
        ''' </summary>
        Public Function OpenClientPageAsync(ByVal request As TouchTerminalVenda.CompumateServico.OpenClientPageRequest) As System.Threading.Tasks.Task(Of TouchTerminalVenda.CompumateServico.OpenClientPageResponse) Implements TouchTerminalVenda.CompumateServico.IServico.OpenClientPageAsync
            Return MyBase.Channel.OpenClientPageAsync(request)
        End Function
        
        ''' <summary>
        ''' Sends a query as eight flat arguments and returns the reply bytes, which
        ''' MyExtensions.OpenService decodes into a Recordset. Unlike the paging call, this one
        ''' carries no page, row or count arguments.
        ''' </summary>
        Public Function OpenClient(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Byte() Implements TouchTerminalVenda.CompumateServico.IServico.OpenClient
            Return MyBase.Channel.OpenClient(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Async twin of OpenClient; each Async method below mirrors its synchronous partner in the
        ''' same way. A fault surfaces when the Task is awaited rather than at the call itself.
        ''' </summary>
        Public Function OpenClientAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Byte()) Implements TouchTerminalVenda.CompumateServico.IServico.OpenClientAsync
            Return MyBase.Channel.OpenClientAsync(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Sends bySql with the other arguments and returns nothing. A fault from the channel is
        ''' raised here as an exception.
        ''' </summary>
        Public Sub ExecuteClient(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClient
            MyBase.Channel.ExecuteClient(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Sub
        
        Public Function ExecuteClientAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientAsync
            Return MyBase.Channel.ExecuteClientAsync(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Same argument shape as ExecuteClient, except that the byte array byCompressSource
        ''' replaces the bySql string.
        ''' </summary>
        Public Sub ExecuteClientCompress(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource() As Byte, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientCompress
            MyBase.Channel.ExecuteClientCompress(userName, password, bykey, byGuid, byCompressSource, byTable, byDataBase, byTimeOut)
        End Sub
        
        Public Function ExecuteClientCompressAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource() As Byte, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientCompressAsync
            Return MyBase.Channel.ExecuteClientCompressAsync(userName, password, bykey, byGuid, byCompressSource, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Same arguments as ExecuteClientCompress, but the service returns a Long, which is passed
        ''' straight back.
        ''' </summary>
        Public Function ExecuteClientIDCompress(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource() As Byte, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Long Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientIDCompress
            Return MyBase.Channel.ExecuteClientIDCompress(userName, password, bykey, byGuid, byCompressSource, byTable, byDataBase, byTimeOut)
        End Function
        
        Public Function ExecuteClientIDCompressAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal byCompressSource() As Byte, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Long) Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientIDCompressAsync
            Return MyBase.Channel.ExecuteClientIDCompressAsync(userName, password, bykey, byGuid, byCompressSource, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Text counterpart of ExecuteClientIDCompress: bySql goes in and a Long comes back.
        ''' </summary>
        Public Function ExecuteClientID(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As Long Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientID
            Return MyBase.Channel.ExecuteClientID(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Function
        
        Public Function ExecuteClientIDAsync(ByVal userName As String, ByVal password As String, ByVal bykey As Integer, ByVal byGuid As System.Guid, ByVal bySql As String, ByVal byTable As String, ByVal byDataBase As String, ByVal byTimeOut As Integer) As System.Threading.Tasks.Task(Of Long) Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteClientIDAsync
            Return MyBase.Channel.ExecuteClientIDAsync(userName, password, bykey, byGuid, bySql, byTable, byDataBase, byTimeOut)
        End Function
        
        ''' <summary>
        ''' Takes only credentials, bySql and byTabela, with no key, Guid, database or timeout, and
        ''' returns the service's bytes.
        ''' </summary>
        Public Function OpenServer(ByVal userName As String, ByVal password As String, ByVal bySql As String, ByVal byTabela As String) As Byte() Implements TouchTerminalVenda.CompumateServico.IServico.OpenServer
            Return MyBase.Channel.OpenServer(userName, password, bySql, byTabela)
        End Function
        
        Public Function OpenServerAsync(ByVal userName As String, ByVal password As String, ByVal bySql As String, ByVal byTabela As String) As System.Threading.Tasks.Task(Of Byte()) Implements TouchTerminalVenda.CompumateServico.IServico.OpenServerAsync
            Return MyBase.Channel.OpenServerAsync(userName, password, bySql, byTabela)
        End Function
        
        ''' <summary>
        ''' Sends the byRetorno bytes together with a Guid, a key and a row count; nothing comes
        ''' back.
        ''' </summary>
        Public Sub PutServer(ByVal userName As String, ByVal password As String, ByVal byGuid As System.Guid, ByVal byKey As Integer, ByVal byRetorno() As Byte, ByVal byRowCount As Long) Implements TouchTerminalVenda.CompumateServico.IServico.PutServer
            MyBase.Channel.PutServer(userName, password, byGuid, byKey, byRetorno, byRowCount)
        End Sub
        
        Public Function PutServerAsync(ByVal userName As String, ByVal password As String, ByVal byGuid As System.Guid, ByVal byKey As Integer, ByVal byRetorno() As Byte, ByVal byRowCount As Long) As System.Threading.Tasks.Task Implements TouchTerminalVenda.CompumateServico.IServico.PutServerAsync
            Return MyBase.Channel.PutServerAsync(userName, password, byGuid, byKey, byRetorno, byRowCount)
        End Function
        
        ''' <summary>
        ''' Sends the credentials and the single string byComando; nothing comes back.
        ''' </summary>
        Public Sub ExecuteServer(ByVal userName As String, ByVal password As String, ByVal byComando As String) Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteServer
            MyBase.Channel.ExecuteServer(userName, password, byComando)
        End Sub
        
        Public Function ExecuteServerAsync(ByVal userName As String, ByVal password As String, ByVal byComando As String) As System.Threading.Tasks.Task Implements TouchTerminalVenda.CompumateServico.IServico.ExecuteServerAsync
            Return MyBase.Channel.ExecuteServerAsync(userName, password, byComando)
        End Function
        
        ''' <summary>
        ''' Sends path and bytes to the service. This method itself writes no local file.
        ''' </summary>
        Public Sub WriteAllBytes(ByVal userName As String, ByVal password As String, ByVal path As String, ByVal bytes() As Byte) Implements TouchTerminalVenda.CompumateServico.IServico.WriteAllBytes
            MyBase.Channel.WriteAllBytes(userName, password, path, bytes)
        End Sub
        
        Public Function WriteAllBytesAsync(ByVal userName As String, ByVal password As String, ByVal path As String, ByVal bytes() As Byte) As System.Threading.Tasks.Task Implements TouchTerminalVenda.CompumateServico.IServico.WriteAllBytesAsync
            Return MyBase.Channel.WriteAllBytesAsync(userName, password, path, bytes)
        End Function
        
        ''' <summary>
        ''' Returns whatever bytes the service sends back for path. No local file is read by this
        ''' method.
        ''' </summary>
        Public Function ReadAllBytes(ByVal userName As String, ByVal password As String, ByVal path As String) As Byte() Implements TouchTerminalVenda.CompumateServico.IServico.ReadAllBytes
            Return MyBase.Channel.ReadAllBytes(userName, password, path)
        End Function
        
        Public Function ReadAllBytesAsync(ByVal userName As String, ByVal password As String, ByVal path As String) As System.Threading.Tasks.Task(Of Byte()) Implements TouchTerminalVenda.CompumateServico.IServico.ReadAllBytesAsync
            Return MyBase.Channel.ReadAllBytesAsync(userName, password, path)
        End Function
        
        ''' <summary>
        ''' Passes an address, a port, a byte payload and three timeout values, and returns the
        ''' service's Boolean reply.
        ''' </summary>
        Public Function Imprimir(ByVal byIP As String, ByVal byPorta As Integer, ByVal byTexto() As Byte, ByVal byConnectTimeOut As Integer, ByVal bySendTimeout As Integer, ByVal byReceiveTimeout As Integer) As Boolean Implements TouchTerminalVenda.CompumateServico.IServico.Imprimir
            Return MyBase.Channel.Imprimir(byIP, byPorta, byTexto, byConnectTimeOut, bySendTimeout, byReceiveTimeout)
        End Function
        
        ''' <summary>
        ''' Async twin of Imprimir; the Boolean arrives as the Task's result.
        ''' </summary>
        Public Function ImprimirAsync(ByVal byIP As String, ByVal byPorta As Integer, ByVal byTexto() As Byte, ByVal byConnectTimeOut As Integer, ByVal bySendTimeout As Integer, ByVal byReceiveTimeout As Integer) As System.Threading.Tasks.Task(Of Boolean) Implements TouchTerminalVenda.CompumateServico.IServico.ImprimirAsync
            Return MyBase.Channel.ImprimirAsync(byIP, byPorta, byTexto, byConnectTimeOut, bySendTimeout, byReceiveTimeout)
        End Function
    End Class
    
End Namespace
