' Modal text-entry dialog: the caller sets the prompt (pbMensagemINPUTBOX) and starting value
' (pbValorTexto) before showing it, and reads the answer from fRetorno afterwards. OK and Enter
' store the typed text, and Escape stores an empty string. While the entry box has focus, the
' on-screen keyboard is started if the shared setting allows it.
Imports System.Windows
Imports System.Windows.Input

Public Class MessageInputDialog
    Public fObject As Object
    Public fRetorno As String = ""
    Public pbMensagemINPUTBOX As String
    Public pbValorTexto As String = ""

    Dim fUtilizarTecladoVirtual As Boolean
    Dim fOSK As Boolean
    Dim fString As String = ""

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Call CarregaImagemMensagem()

        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        cmdOK.Visibility = Visibility.Visible

        'Utiliza teclado virtual?
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

        'Atualiza o textbox com a mensagem e o valor do texto
        TextBox2.Text = pbMensagemINPUTBOX
        TextBox1.Text = pbValorTexto

        'Muda foco e seleciona o texto colocado em Valor Texto
        If TextBox1.IsEnabled Then
            TextBox1.Focus()
            ' SelectAll must follow Focus, because the GotFocus handler moves the caret to the end
            ' and would otherwise drop the selection.
            TextBox1.SelectAll()
        End If
    End Sub

    Sub CarregaImagemMensagem()
        Me.MensagemINPUTBOX.Background = pbVetImagensTelaPrincipal(20)
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        fRetorno = TextBox1.Text

        ' Every exit sets DialogResult to False, so the caller must tell OK from cancel by
        ' fRetorno, not by the dialog result.
        Me.DialogResult = False
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        fString = fString & Str(e.Key)

        If e.Key = Key.Enter Then
            ' Unlike the OK button, Enter strips every hyphen, so "12-34" is returned as "1234".
            fRetorno = Replace(TextBox1.Text, "-", "")

            Me.DialogResult = False
        ElseIf e.Key = Key.Escape Then
            ' An empty string signals cancellation to the caller.
            fRetorno = ""

            Me.DialogResult = False
            Me.Close()
        End If
    End Sub

    Sub AbrirTecladoVirtual()
        TextBox1.SelectionStart = Len(TextBox1.Text)

        If fUtilizarTecladoVirtual Then
            On Error Resume Next

            ' A failure to start the keyboard is ignored, yet fOSK is still set.
            Process.Start("osk.exe")

            On Error GoTo 0

            fOSK = True
        End If

        TextBox1.Focus()

        Exit Sub

        On Error GoTo Erro

        Exit Sub

Erro:
        MsgBox("Função AbrirTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub

    Sub FecharTecladoVirtual()
        Dim aProcessStart As Process()

        aProcessStart = Process.GetProcessesByName("osk")

        On Error Resume Next

        ' Kills every "osk" process, whether or not this dialog started it; fOSK only decides
        ' whether focus moves to OK.
        For Each proccess In aProcessStart
            proccess.Kill()
        Next

        On Error GoTo 0

        If fOSK Then
            fOSK = False

            cmdOK.Focus()
        End If

        Exit Sub

        On Error GoTo Erro

        Exit Sub

Erro:
        MsgBox("Função FecharTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub

    Private Sub TextBox1_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox1.LostFocus
        FecharTecladoVirtual()
    End Sub

    Private Sub TextBox1_GotFocus(sender As Object, e As RoutedEventArgs) Handles TextBox1.GotFocus
        AbrirTecladoVirtual()
    End Sub
End Class
