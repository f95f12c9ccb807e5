Imports System.ServiceModel

Module Service
    ''' <summary>
    ''' Every call below goes through this shared client. CarregarURL replaces it, so calls made
    ''' before then use the client's default endpoint configuration.
    ''' </summary>
    Public glServico As New CompumateServico.ServicoClient
    ''' <summary>
    ''' Username and Password are sent as the first two arguments of every ExecuteClient and
    ''' ExecuteClientID call.
    ''' </summary>
    Public Property Username As String = "SERVICE_USER_PLACEHOLDER"
    Public Property Password As String = "SERVICE_PASSWORD_PLACEHOLDER"

    ''' <summary>
    ''' Rebuilds glServico for the given address. The message, buffer and array-length limits are
    ''' raised to Int32.MaxValue so large responses are not rejected by the binding's default
    ''' quotas.
    ''' </summary>
    Public Sub CarregarURL(byURL As String)
        Dim basicBinding As New BasicHttpBinding
        basicBinding.MaxReceivedMessageSize = Int32.MaxValue
        basicBinding.MaxBufferSize = Int32.MaxValue
        basicBinding.ReaderQuotas.MaxArrayLength = Int32.MaxValue

        glServico = New CompumateServico.ServicoClient(basicBinding, New EndpointAddress(byURL))
    End Sub

    ''' <summary>
    ''' Builds an EXEC Exclusao statement from the base, table, where text and current glUsuario,
    ''' each formatted by ValorSQL. It runs the statement in that same base with a new Guid, a wait
    ''' cursor and a message on failure. It returns False only when ExecuteService fails.
    ''' </summary>
    Public Function ExclusaoService(byTabela As String, byWhere As String, Optional ByVal byBase As String = "GERAL") As Boolean
        ' byWhere tem que ficar com a cara de um WHERE. Taí o EXEC do servidor que não me deixa mentir
        ' Não é pra ser AND ou OR. Aqui não é INSERT !

        Dim Sql As String

        Sql = String.Format("EXEC Exclusao {0}, {1}, {2}, {3}", ValorSQL(byBase, Recordset.TP.Texto), ValorSQL(byTabela, Recordset.TP.Texto), ValorSQL(byWhere, Recordset.TP.Texto), ValorSQL(glUsuario, Recordset.TP.Numerico))

        If Not ExecuteService(Sql, byBase, Guid.NewGuid, False, True) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends the SQL text for the named database; True means only that no exception was thrown. On
    ''' failure it restores the cursor, optionally shows a message, and logs the error with the
    ''' source SQL.
    ''' </summary>
    Public Function ExecuteService(source As String, database As String, guid As Guid, Optional waitCursor As Boolean = False, Optional ByVal msg As Boolean = True) As Boolean
        Try
            If waitCursor Then Cursor.Current = Cursors.WaitCursor

            glServico.ExecuteClient(Username, Password, 0, guid, source, "", database, 0)

            If waitCursor Then Cursor.Current = Cursors.Default
            Return True
        Catch ex As Exception
            If waitCursor Then Cursor.Current = Cursors.Default
            If msg Then MessageBox.Show("ExecuteService falhou: " & ex.Message.ToString, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            glCommander.GravarLog("ExecuteService falhou: " & ex.Message.ToString & " Source: " & source, True, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as ExecuteService but returns the Long from ExecuteClientID. On
    ''' failure it returns 0, so a failure looks like a zero result, and the log omits the source
    ''' SQL.
    ''' </summary>
    Public Function ExecuteServiceID(source As String, database As String, guid As Guid, Optional waitCursor As Boolean = False, Optional ByVal msg As Boolean = True) As Long
        Dim IDRegistro As Long = 0

        Try
            If waitCursor Then Cursor.Current = Cursors.WaitCursor

            IDRegistro = glServico.ExecuteClientID(Username, Password, 0, guid, source, "", database, 0)

            If waitCursor Then Cursor.Current = Cursors.Default
            Return IDRegistro
        Catch ex As Exception
            If waitCursor Then Cursor.Current = Cursors.Default
            If msg Then MessageBox.Show("ExecuteServiceID falhou: " & ex.Message.ToString, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            glCommander.GravarLog("ExecuteServiceID falhou: " & ex.Message.ToString, True, "", "")
            Return IDRegistro
        End Try
    End Function
End Module
