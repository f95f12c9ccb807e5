' Stand-in for the server behind servico.svc (SQL Server and the real service can't be had here).
Imports System.ServiceModel

''' <summary>
''' Server side of the four operations the client calls. Names, parameter order, Actions and the
''' namespace follow the client's proxy, so it talks to this host unchanged.
''' </summary>
<ServiceContract(Name:="IServico", Namespace:="http://tempuri.org/")>
Public Interface IServico

    <OperationContract(Action:="http://tempuri.org/IServico/OpenClient", ReplyAction:="http://tempuri.org/IServico/OpenClientResponse")>
    Function OpenClient(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer) As Byte()

    <OperationContract(Action:="http://tempuri.org/IServico/OpenClientPage", ReplyAction:="http://tempuri.org/IServico/OpenClientPageResponse")>
    Function OpenClientPage(request As OpenClientPageRequest) As OpenClientPageResponse

    <OperationContract(Action:="http://tempuri.org/IServico/ExecuteClient", ReplyAction:="http://tempuri.org/IServico/ExecuteClientResponse")>
    Sub ExecuteClient(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer)

    <OperationContract(Action:="http://tempuri.org/IServico/ExecuteClientID", ReplyAction:="http://tempuri.org/IServico/ExecuteClientIDResponse")>
    Function ExecuteClientID(userName As String, password As String, bykey As Integer, byGuid As Guid, bySql As String, byTable As String, byDataBase As String, byTimeOut As Integer) As Long

End Interface

''' <summary>Request of the paged query: wrapper OpenClientPage, members in order 0 to 11.</summary>
<MessageContract(WrapperName:="OpenClientPage", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>
Public Class OpenClientPageRequest
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=0)> Public userName As String
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=1)> Public password As String
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=2)> Public bykey As Integer
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=3)> Public byGuid As Guid
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=4)> Public bySql As String
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=5)> Public byTable As String
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=6)> Public byDataBase As String
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=7)> Public byTimeOut As Integer
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=8)> Public byPage As Long
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=9)> Public byRows As Long
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=10)> Public byRowCount As Long
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=11)> Public bySqlCount As String
End Class

''' <summary>Response of the paged query: the page's bytes, then the total row count.</summary>
<MessageContract(WrapperName:="OpenClientPageResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>
Public Class OpenClientPageResponse
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=0)> Public OpenClientPageResult As Byte()
    <MessageBodyMember(Namespace:="http://tempuri.org/", Order:=1)> Public byRowCount As Long
End Class
