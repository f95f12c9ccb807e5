' Extension methods that fill a Recordset from the remote service. The reply bytes are turned into
' text by tbl.GetString and then loaded by tbl.SetXMLDecompress into a fresh DataTable.
' OpenService uses the shared Service.glServico client, or a one-off client with its own binding
' when a positive timeout is given. OpenServicePAGE always uses the shared client and the paging
' call. On an exception both methods set tbl.EOF, so callers can check it instead of reading rows.
Imports CentralCompumate.Net

Module MyExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function OpenService(ByVal tbl As Recordset, ByVal source As String, ByVal table As String, Optional ByVal database As String = "GERAL", Optional ByVal waitCursor As Boolean = False, Optional ByVal msg As Boolean = True, Optional ByVal byTimeOut As Integer = 0) As Boolean
        Try
            If waitCursor Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim byRetorno(-1) As Byte
            If byTimeOut > 0 Then
                ' The Integer.MaxValue limits let large replies through, which the binding's
                ' default size limits would reject.
                Dim binding As ServiceModel.BasicHttpBinding = New ServiceModel.BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue, .MaxBufferSize = Integer.MaxValue}
                binding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
                binding.SendTimeout = New TimeSpan(0, 0, byTimeOut)
                Dim ObjcServiceClient As New TouchTerminalVenda.CompumateServico.ServicoClient(binding, New ServiceModel.EndpointAddress(glCommander.URL & "/servico.svc"))
                ' The service's own timeout argument is always 0 here. byTimeOut affects only the
                ' binding.
                ' The one-off client is closed after its call, or aborted when the call fails.
                Try
                    byRetorno = ObjcServiceClient.OpenClient(Service.Username, Service.Password, 0, Guid.NewGuid, source, table, database, 0)
                    ObjcServiceClient.Close()
                Catch
                    ObjcServiceClient.Abort()
                    Throw
                End Try
            Else
                byRetorno = Service.glServico.OpenClient(Service.Username, Service.Password, 0, Guid.NewGuid, source, table, database, 0)
            End If

            ' A new empty DataTable replaces the old one before decoding, so rows from an earlier
            ' query never mix with the new result.
            tbl.DataTable = New DataTable With {.TableName = String.Empty}
            tbl.SetXMLDecompress(tbl.GetString(byRetorno))
            If waitCursor Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return True
        Catch exc As Exception
            ' The message box appears only when both waitCursor and msg are True. The log entry
            ' below is written in every failure case.
            If waitCursor Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                If msg Then System.Windows.Forms.MessageBox.Show("OpenService falhou: " & exc.Message.ToString, "Atenção", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End If
            glCommander.GravarLog("OpenService falhou: " & exc.Message.ToString & "- Comando Executado: " & source, True, "", "")
            tbl.EOF = True
            Return False
        End Try
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Sub OpenServicePAGE(ByVal tbl As Recordset, ByVal source As String, ByVal table As String, Optional ByVal database As String = "GERAL", Optional ByVal page As Long = 0, Optional ByVal qtde As Long = 0, Optional ByRef byRowCount As Long = 0, Optional ByVal bySqlCount As String = "")
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' byRowCount is ByRef and is updated from the reply, so the caller receives the count
            ' after a successful call.
            Dim byRetorno = Service.glServico.OpenClientPage(Service.Username, Service.Password, 0, Guid.NewGuid, source, table, database, 0, page, qtde, byRowCount, bySqlCount)
            tbl.DataTable = New DataTable With {.TableName = String.Empty}
            tbl.SetXMLDecompress(tbl.GetString(byRetorno))
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch exc As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            System.Windows.Forms.MessageBox.Show("OpenService falhou: " & exc.Message.ToString, "Atenção", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            tbl.EOF = True
        End Try
    End Sub
End Module
