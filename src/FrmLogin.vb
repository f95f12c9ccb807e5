Imports System.IO
Imports CentralCompumate.Net
Public Class FrmLogin
    ''' <summary>
    ''' Public so other code can read or set it; nothing in this form reads it.
    ''' </summary>
    Public pbOperacao As String
    ''' <summary>
    ''' Last key code seen by the form's KeyDown handler. TxtSenha_LostFocus reads it to tell
    ''' whether Enter moved focus out of the password box, and TxtSenha_GotFocus resets it to 0.
    ''' </summary>
    Private fTecla As Long
    ''' <summary>
    ''' Makes sure the Load handler brings the window to the foreground only once.
    ''' </summary>
    Private fSistemaAtivo As Boolean = False
    Private fOSK As Boolean
    Private fUtilizarTecladoVirtual As Boolean
    Private fLoginOcultoFeito As Boolean

    ''' <summary>
    ''' Win32 call used by the Load handler to bring this form to the front.
    ''' </summary>
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean

    Private Sub CmdFechar_Click(sender As Object, e As EventArgs) Handles cmdFechar.Click
        Encerrar()
    End Sub

    Private Sub Encerrar()
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Runs on every activation, including each time a message box from a failed login closes and
    ''' control returns here.
    ''' </summary>
    Private Sub FrmLogin_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If txtOperador.Enabled Then
            txtOperador.Focus()
        Else
            txtSenha.Focus()
        End If

        ' Registry setting under the process name, defaulting to 0. A value above 0 names an
        ' operator who logs in automatically, because Login skips the password comparison while
        ' glOperadorOculto > 0.
        glOperadorOculto = GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "TouchTerminalVendaOperadorOculto", 0)
        If glOperadorOculto > 0 Then
            txtOperador.Text = glOperadorOculto
            ' Once only: each message box of a failed login activates the form again.
            If Not fLoginOcultoFeito Then
                fLoginOcultoFeito = True
                Login()
            End If
        Else
            fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual
        End If

    End Sub

    ''' <summary>
    ''' KeyPreview-style handler: it sees keys for the whole form, so Escape ends the process from
    ''' any control.
    ''' </summary>
    Private Sub FrmLogin_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        fTecla = e.KeyCode

        ' Up and Enter are handled by SetPosUp and SetPosDown only when the focused control is not
        ' a TextBoxEx.
        If e.KeyCode = Keys.Up Then
            If Not TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then SetPosUp()
        End If

        If e.KeyCode = Keys.Enter Then
            If Not TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then SetPosDown()
        End If

        If e.KeyCode = Keys.Escape Then
            Encerrar()
        End If

        ' Debug shortcut: under a debugger, F12 fills operator 1 with password "1" and logs in.
        If Debugger.IsAttached Then
            If fTecla = Keys.F12 Then
                txtOperador.Text = 1
                txtSenha.Text = "1"
                Login()
            End If
        End If

    End Sub

    Private Sub FrmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not fSistemaAtivo Then
            SetForegroundWindow(Me.Handle) ' Janela ativa
            fSistemaAtivo = True
        End If

        ' The INI file is written from the registry on every load, before any login tries to load
        ' the connection.
        CriaConexaoINI()
    End Sub

    ''' <summary>
    ''' Returns True only when all four checks pass: the connection loads, glCommander.URL is not
    ''' empty, the service URL loads, and a test query on Empresa returns a ChaveInstalacao field.
    ''' On the first failure it sets False, opens FrmCaminho so the path can be corrected, and
    ''' stops. Login aborts when this returns False.
    ''' </summary>
    Public Function ValidarConexao() As Boolean
        Dim URL As String
        Dim rs As Recordset
        Dim CS As String

        URL = ""
        ValidarConexao = True

        If Not glCommander.CarregarConexao(URL) Then
            glCommander.GravarLog("Não foi possível CARREGAR CONEXÃO.", False, "", "")
            ValidarConexao = False
            Dim Frm As New FrmCaminho
            Frm.ShowDialog()
            Exit Function
        End If

        If glCommander.URL = "" Then
            ValidarConexao = False
            Dim Frm As New FrmCaminho
            Frm.ShowDialog()
            Exit Function
        End If

        Try
            CarregarURL(glCommander.URL & "/servico.svc")
        Catch ex As Exception
            ValidarConexao = False

            MsgBox("Não foi possível carregar URL: " & ex.Message, vbInformation)
            Dim Frm As New FrmCaminho
            Frm.ShowDialog()
            Exit Function
        End Try

        rs = New Recordset
        ' The test query checks the whole chain: URL, web service and the SQL Server behind it.
        If Not rs.OpenService("SELECT ChaveInstalacao FROM Empresa", "Empresa", "GERAL", True, True, 0) Then
            ValidarConexao = False
            MsgBox("Teste de comando da URL falhou - verifique a URL, Webservice e conexão SQL Server no web.config.", vbInformation)
            Dim frm As New FrmCaminho
            frm.ShowDialog()
            Exit Function
        End If

        Try
            ' Reading the field throws if the query returned no usable row, which counts as a
            ' failed test.
            CS = rs.Fields("ChaveInstalacao")
        Catch ex As Exception
            ValidarConexao = False
            MsgBox("Teste de comando da URL falhou - verifique a URL, Webservice e conexão SQL Server no web.config.", vbInformation)
            Dim frm As New FrmCaminho
            frm.ShowDialog()
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Shared so it can run without a form instance. It deletes and recreates Conexao.ini in
    ''' glCommander.Path, then writes a two-line INI: a "[SERVICE]" section and "URL=" followed by
    ''' the registry value ConexaoURL. It uses file number 1, so that number must be free when this
    ''' runs.
    ''' </summary>
    Friend Shared Sub CriaConexaoINI()
        Dim URL As String

        URL = GetSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", "")

        If File.Exists(glCommander.Path & "\Conexao.ini") Then
            File.Delete(glCommander.Path & "\Conexao.ini")
        End If

        If Not File.Exists(glCommander.Path & "\Conexao.ini") Then
            File.Create(glCommander.Path & "\Conexao.ini").Dispose()
        End If

        FileOpen(1, glCommander.Path & "\Conexao.ini", OpenMode.Output)
        PrintLine(1, "[SERVICE]")
        PrintLine(1, "URL=" & URL)
        FileClose(1)
    End Sub

    Public Sub AbrirTecladoVirtual()
        If fUtilizarTecladoVirtual Then
            ' If osk.exe fails to start, the error is ignored. Later errors go to the Erro
            ' handler.
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Erro
            fOSK = True
        End If
        txtOperador.Focus()
        Exit Sub

Erro:
        MsgBox("Função AbrirTecladoVirtual" & vbCrLf &
               "Erro: " & Err.Number & vbCrLf & Err.Description,
               vbCritical, "Erro")
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Login()
    End Sub

    ''' <summary>
    ''' Flow: validate the connection, then Inicia, then look up the operator by numeric code. Val
    ''' turns non-numeric text into 0. The password must match exactly unless the hidden-operator
    ''' mode is active. On success, a missing salesperson ends the process; otherwise the form
    ''' closes and configuration loads before the start window opens.
    ''' </summary>
    Public Sub Login()
        Dim rs As Recordset

        rs = New Recordset

        If Not ValidarConexao() Then Exit Sub

        Inicia()

        rs.OpenService("Select Senha, Vendedor from Operador where Codigo = " & CLng(Val(txtOperador.Text)), "Operador", "GERAL", False, True, 0)

        ' glUsuario is set before the result is checked, so it holds the typed code even when
        ' login fails.
        glUsuario = txtOperador.Text

        CarregaImagens()

        If Not rs.EOF Then
            If glOperadorOculto > 0 Or (rs.Fields("Senha") = txtSenha.Text) Then
                glCommander.Operador = txtOperador.Text
                ' Operator 0 never reads Vendedor. It gets salesperson 0 and so always reaches the
                ' exit below.
                If glCommander.Operador > 0 Then
                    glVendedor = rs.Fields("Vendedor")
                Else
                    glVendedor = 0
                End If

                If glVendedor = 0 Then
                    MsgBox("Vendedor não configurado para Operador " & glUsuario, vbCritical, "Atenção")
                    Encerrar()
                End If

                ' The login form is closed and disposed first. The code after this still runs
                ' inside this method, and AbrirTelaInicial then blocks on the chosen window's
                ' modal dialog.
                Me.Close()
                Me.Dispose()
                CarregaConfiguracaoRetaguarda()
                CarregaConfiguracaoEntradaPadrao()
                CopiaImagensProdutoArquivo(Nothing)
                If glUtilizarTabelaListaPrecoProcessada Then
                    Atualiza_Precos()
                End If

                AbrirTelaInicial()

            Else
                MsgBox("Senha para operador " & txtOperador.Text & " inválida!", vbCritical, "Atenção")
                txtSenha.Focus()
            End If
        Else
            MsgBox("Operador inexistente!", vbCritical, "Atenção")
            txtOperador.Focus()
        End If

    End Sub

    ''' <summary>
    ''' glTelaInicial selects the start window. Values 0 and 5 both open PrincipalWindow modally.
    ''' </summary>
    Private Sub AbrirTelaInicial()
        Select Case glTelaInicial
            Case 0
                Dim Frm As New PrincipalWindow
                Frm.ShowDialog()
            Case 1
                Dim Frm As New ProductionWindow
                Frm.ShowDialog()
            Case 2
                Dim Frm As New CounterWindow
                Frm.ShowDialog()
            Case 3
                Dim Frm As New SecondCounterScreen
                Frm.ShowDialog()
            Case 4
                Dim Frm As New MainWindow

                Frm.ShowDialog()
            Case 5
                Dim Frm As New PrincipalWindow
                Frm.ShowDialog()
            Case 6
                Dim Frm As New DeliveredOrdersWindow
                Frm.ShowDialog()
            ' Value 7 shows PrincipalWindow without blocking, then a modal weighing screen:
            ' FrmAutoPeso when glAutoPeso is set, otherwise ScaleWindow. Neither opens when
            ' glErroFecharTela is set.
            Case 7
                Dim F As New PrincipalWindow
                F.Show()

                If glAutoPeso = True Then
                    Dim Frm As New FrmAutoPeso
                    If Not glErroFecharTela Then
                        Frm.ShowDialog()
                    End If
                Else
                    Dim Frm As New ScaleWindow
                    If Not glErroFecharTela Then
                        Frm.ShowDialog()
                    End If
                End If
            ' Any other value shows PrincipalWindow and opens the table-items screen over it in
            ' Site mode.
            Case Else
                Dim F As New PrincipalWindow

                F.Show()

                glMesaItens = Enums.TipoMesa.Site

                AbrirTelaMesaItens(F)

        End Select
    End Sub

    ''' <summary>
    ''' Badge input: a 12-character code interleaves two 6-digit values. Odd positions form the
    ''' password and even positions form the operator. For example, "102030405061" gives password
    ''' "123456" and operator "000001", so the box gets 1. A non-numeric operator part leaves the
    ''' fields untouched.
    ''' </summary>
    Private Sub TxtOperador_LostFocus(sender As Object, e As EventArgs) Handles txtOperador.LostFocus
        Dim i As Long
        Dim lSenha As String
        Dim lOperador As String

        If Len(txtOperador.Text) <> 12 Then
            Exit Sub
        End If

        lSenha = ""
        lOperador = ""

        For i = 1 To 6
            lSenha = lSenha + Mid(txtOperador.Text, (i * 2) - 1, 1)
            lOperador = lOperador + Mid(txtOperador.Text, i * 2, 1)
        Next i

        If Not IsNumeric(lOperador) Then Exit Sub
        txtOperador.Text = CInt(lOperador)

        If IsNumeric(lSenha) Then
            ' CDbl drops leading zeros, so a password part of "012345" becomes "12345".
            txtSenha.Text = CDbl(lSenha)
        End If

        Login()

    End Sub

    Private Sub TxtSenha_GotFocus(sender As Object, e As EventArgs) Handles txtSenha.GotFocus
        fTecla = 0
    End Sub

    Private Sub CmbConexao_GotFocus(sender As Object, e As EventArgs)
        fTecla = 0
    End Sub

    ''' <summary>
    ''' Logs in only when focus left because Enter was pressed. GotFocus resets fTecla, so a mouse
    ''' click away does not log in.
    ''' </summary>
    Private Sub TxtSenha_LostFocus(sender As Object, e As EventArgs) Handles txtSenha.LostFocus
        If fTecla = Keys.Enter Then
            Login()
        End If
    End Sub

    ''' <summary>
    ''' A right-click on the form background opens FrmCaminho to edit the connection path.
    ''' </summary>
    Private Sub FrmLogin_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim Frm As New FrmCaminho
            Frm.ShowDialog()
        End If

    End Sub
End Class
