Imports System.Windows.Forms

Public Class Notificacao
    ''' <summary>
    ''' Brings an already running TouchTerminalVenda process to the foreground, using the Id of the
    ''' first process with that name; if none is running, it starts the executable from
    ''' glCommander.Path instead. Any error in either branch jumps to the handler, which shows the
    ''' error number and description in a critical message box.
    ''' </summary>
    Public Sub AbrirTouchAtravesDeNotificationIcon()
        On Error GoTo Err_Renamed

        If VerificaAplicativoAberto("TouchTerminalVenda") Then
            AppActivate(Process.GetProcessesByName("TouchTerminalVenda")(0).Id)
        Else
            Process.Start(glCommander.Path & "\TouchTerminalVenda.exe")
        End If

        On Error GoTo Err_Renamed
        Exit Sub
Err_Renamed:
        MsgBox("Função AbrirExeTouchTerminalVenda" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
        Exit Sub
    End Sub

    ''' <summary>
    ''' All four NotifyIcon events call the same method, so a single click or double click can raise
    ''' several of them and run it more than once.
    ''' </summary>
    Private Sub NotifyIcon1_BalloonTipClicked(sender As Object, e As EventArgs) Handles NotifyIcon1.BalloonTipClicked
        AbrirTouchAtravesDeNotificationIcon()
    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click
        AbrirTouchAtravesDeNotificationIcon()
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseClick
        AbrirTouchAtravesDeNotificationIcon()
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        AbrirTouchAtravesDeNotificationIcon()
    End Sub
End Class
