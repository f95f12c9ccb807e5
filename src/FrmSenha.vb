Imports CentralCompumate.Net

Public Class FrmSenha

    ''' <summary>
    ''' Compared by LogValidarOperacao: only the value "CANCELAR ITEM" gets the PERMITIR flag check,
    ''' and any other value passes straight to logging.
    ''' </summary>
    Public pbOperacao As String = "CANCELAR ITEM"
    Public pbCaption As String = "Senha para Cancelamento do Item da Comanda"
    ''' <summary>
    ''' Written into the Obs column of each LogDranolix row created by LogPedirSenha.
    ''' </summary>
    Public pbOBSLog As String = "Cancelamento de item da comanda"

    ''' <summary>
    ''' Holds the last key code seen by FrmSenha_KeyDown. TxtSenha_GotFocus resets it to 0, so
    ''' TxtSenha_LostFocus validates only when Enter was pressed while the password box had focus.
    ''' </summary>
    Private fTecla As Long
    ''' <summary>
    ''' Makes sure the form is pushed to the foreground only on its first Load.
    ''' </summary>
    Private fSistemaAtivo As Boolean = False
    Private fOSK As Boolean

    Private fUtilizarTecladoVirtual As Boolean
    Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean

    ''' <summary>
    ''' Records an authorised operation by inserting one row into LogDranolix, then marks the
    ''' operator as validated.
    ''' </summary>
    Public Function LogPedirSenha(byOperacao As String, byCaption As String, _
            Optional byCupom As Long = 0, Optional byECF As Long = 0, _
            Optional byOperador As String = "", Optional byControleMovimento As Double = 0, _
            Optional byControleMovimentoItem As Double = 0, Optional byItem As Long = 0, _
            Optional byProduto As Long = 0) As Boolean

        Dim llSQL As New Recordset
        llSQL.Add("")
        llSQL.Add("Filial", glTblEmpresa.Fields("Codigo"), Recordset.TP.Numero)
        llSQL.Add("Data", Now, Recordset.TP.DataEHora)
        llSQL.Add("Cupom", byCupom, Recordset.TP.Numero)
        llSQL.Add("ECF", byECF, Recordset.TP.Numero)
        llSQL.Add("Obs", pbOBSLog, Recordset.TP.Texto)
        glCommander.AtribuirDataOperador(llSQL)
        llSQL.Add("OperadorAlt", byOperador, Recordset.TP.Texto)
        llSQL.Add("ControleMovto", byControleMovimento, Recordset.TP.Decimal)
        llSQL.Add("ControleDoItem", byControleMovimentoItem, Recordset.TP.Decimal)
        llSQL.Add("Item", byItem, Recordset.TP.Decimal)
        llSQL.Add("Produto", glCommander.SoNumeros(byProduto, 0), Recordset.TP.Decimal)
        ' Errors from the insert are swallowed, so a logging failure never stops the authorised
        ' operation.
        On Error Resume Next
        ExecuteService(String.Format("INSERT INTO LogDranolix {0}", llSQL.Insert()), "GERAL", Guid.NewGuid)
        On Error GoTo 0
        glOperadorValidado = True
    End Function
    Private Sub CmdFechar_Click(sender As System.Object, e As System.EventArgs) Handles cmdFechar.Click
        Encerrar()
    End Sub
    Private Sub Encerrar()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Focus goes to the operator box when it is enabled, otherwise straight to the password.
    ''' </summary>
    Private Sub FrmSenha_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If txtOperador.Enabled Then
            txtOperador.Focus()
        Else
            txtSenha.Focus()
        End If

    End Sub

    Private Sub FrmSenha_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        fTecla = e.KeyCode
        ' Arrow-up and Enter navigation via SetPosUp/SetPosDown runs only when the active control
        ' is not a TextBoxEx.
        If e.KeyCode = Keys.Up Then
            If TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then
            Else
                SetPosUp()
            End If
        End If

        If e.KeyCode = Keys.Enter Then
            If TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then
            Else
                SetPosDown()
            End If
        End If
        If e.KeyCode = Keys.Escape Then
            Encerrar()
        End If

    End Sub

    Private Sub FrmSenha_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If fSistemaAtivo = False Then
            SetForegroundWindow(Me.Handle)
            fSistemaAtivo = True
        End If
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

    End Sub
    ''' <summary>
    ''' If osk.exe fails to start, the handler shows the error and skips both setting fOSK and
    ''' focusing txtOperador.
    ''' </summary>
    Public Sub AbrirTecladoVirtual()

        If fUtilizarTecladoVirtual Then
            On Error GoTo Erro
            Process.Start("osk.exe")

            On Error GoTo 0
            fOSK = True

        End If

        txtOperador.Focus()
        Exit Sub
Erro:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")

    End Sub
    Private Sub CmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ValidaLogin()
    End Sub
    ''' <summary>
    ''' A non-numeric operator code stops here without any message.
    ''' </summary>
    Public Sub ValidaLogin()

        If Not IsNumeric(txtOperador.Text) Then
            txtOperador.Focus()
            Exit Sub
        End If

        ' txtOperador.Text is converted implicitly to the Long parameter, which is safe after the
        ' IsNumeric check.
        If LogValidarOperador(pbOperacao, txtOperador.Text, txtSenha.Text) Then
            glCodigoOperadorValidado = txtOperador.Text
            glOperadorValidado = True
            Encerrar()
        Else
            glOperadorValidado = False
            txtOperador.Focus()
        End If

    End Sub

    ''' <summary>
    ''' A 12-character entry is read as password and operator interleaved. Odd positions give the
    ''' password and even positions give the operator. For example, "102030445662" gives password
    ''' "123456" and operator "000042", and CInt turns the operator into 42.
    ''' </summary>
    Private Sub TxtOperador_LostFocus(sender As Object, e As System.EventArgs) Handles txtOperador.LostFocus
        If Len(txtOperador.Text) = 12 Then
            Dim lbOperador As String
            Dim lbSenha As String
            Dim lnI As Long
            lbOperador = ""
            lbSenha = ""
            For lnI = 1 To 6
                lbSenha = lbSenha + Mid(txtOperador.Text, lnI + lnI - 1, 1)
                lbOperador = lbOperador + Mid(txtOperador.Text, lnI + lnI, 1)
            Next
            If Not IsNumeric(lbOperador) Then Exit Sub
            ' The numeric conversions drop leading zeros, so a password such as "012345" is
            ' written back as "12345".
            txtOperador.Text = CInt(lbOperador)
            If IsNumeric(lbSenha) Then
                txtSenha.Text = CDbl(lbSenha)
            End If
        End If

    End Sub

    Private Sub TxtSenha_GotFocus(sender As Object, e As System.EventArgs) Handles txtSenha.GotFocus
        fTecla = 0
    End Sub
    Private Sub CmbConexao_GotFocus(sender As Object, e As System.EventArgs)
        fTecla = 0
    End Sub
    Private Sub TxtSenha_LostFocus(sender As Object, e As System.EventArgs) Handles txtSenha.LostFocus

        ' Enter moves focus out of the password box, so losing focus with fTecla = Enter is
        ' treated as confirming the login.
        If fTecla = Keys.Enter Then ValidaLogin()

    End Sub
    ''' <summary>
    ''' Runs four checks in order, each showing its own message and closing the recordset before
    ''' returning False: the code is not the logged-in operator, the operator exists, the password
    ''' matches and is not null, and the operator is not inactive.
    ''' </summary>
    Public Function LogValidarOperador(byOperacao As String, _
                                       byOperador As Long, bySenha As String) As Boolean

        Dim llConn As New Recordset
        LogValidarOperador = False
        If byOperador = glCommander.Operador Then
            MsgBox("Operador não pode ser o que está logado no sistema.", vbCritical)
            Exit Function
        End If
        ' Concatenating the code is possible only because byOperador is already a Long.
        llConn.OpenService("Select * from Operador where codigo = " & byOperador & " ", "Operador", "GERAL")
        If llConn.EOF Then
            MsgBox("Operador inexistente", vbCritical)
            llConn.Close()
            Exit Function
        End If

        If IsDBNull(llConn.Fields("Senha")) OrElse llConn.Fields("Senha") <> bySenha Then
            MsgBox("Senha Inválida para operador " & llConn.Fields("Nome"), vbInformation, "Mensagem")
            llConn.Close()
            Exit Function
        End If
        If llConn.Fields("Inativo") = 1 Then
            MsgBox("Operador inativo!", vbCritical, "Atenção")
            llConn.Close()
            Exit Function
        End If
        If Not LogValidarOperacao(llConn, byOperacao, byOperador) Then
            llConn.Close()
            Exit Function
        End If
        llConn.Close()
        LogValidarOperador = True
    End Function
    ''' <summary>
    ''' PERMITIR is a character-flag string. For item cancellation, position 30 decides the result,
    ''' and "0" denies it. When the string is shorter than 30 characters, Mid returns "" and
    ''' position 6 must be "1" instead.
    ''' </summary>
    Private Function LogValidarOperacao(tblOperador As Recordset, byOperacao As String, byOperador As Long) As Boolean
        LogValidarOperacao = False
        If byOperacao = "CANCELAR ITEM" Then
            If Mid(tblOperador.Fields("PERMITIR"), 30, 1) = "0" Then
                MsgBox("Operador não tem permissão para CANCELAMENTO DE ITEM", vbCritical)
                Exit Function
            ElseIf Mid(tblOperador.Fields("PERMITIR"), 30, 1) = "" Then
                If Mid(tblOperador.Fields("PERMITIR"), 6, 1) <> "1" Then
                    MsgBox("Operador não tem permissão para CANCELAMENTO DE ITEM", vbCritical)
                    Exit Function
                End If
            End If
        End If

        ' Every successful validation writes a log row before returning True, with the authorising
        ' operator code stored as OperadorAlt.
        LogPedirSenha(byOperacao, pbCaption, byOperador:=byOperador)

        LogValidarOperacao = True

    End Function
End Class
