' Startup forces software rendering, stops a second instance, makes sure a log folder exists
' beside the executable, then shows the login form modally.
Imports System.Windows.Media

Partial Public Class Application
    Public Sub Application_Startup()
        'define renderização por software para as imagens
        RenderOptions.ProcessRenderMode = System.Windows.Interop.RenderMode.SoftwareOnly
        If PrevInstance() Then
            MsgBox("Aplicativo já está em execução.", MsgBoxStyle.Critical, "Comanda")
            Call KillProcessTouchTerminalVenda()

            End
        End If

        'Cria o diretorio para log
        If Not IO.Directory.Exists(My.Application.Info.DirectoryPath & "\log") Then
            IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\log")
        End If

        Dim login As New FrmLogin
        ' ShowDialog blocks Startup until the login window closes.
        login.ShowDialog()
    End Sub
End Class
