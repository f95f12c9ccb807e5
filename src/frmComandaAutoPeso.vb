''' <summary>
''' Collects a numeric command number. Load reads the global virtual-keyboard setting and focuses
''' the text box. The Confirm button and the Enter key both store the text in pbComanda and close
''' the form, but only when IsNumeric accepts it. AbrirTecladoVirtual starts the on-screen keyboard
''' when the setting allows.
''' </summary>
Public Class FrmComandaAutoPeso

    Private fOSK As Boolean

    Private fUtilizarTecladoVirtual As Boolean

    Private Sub FrmComandaAutoPeso_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub FrmComandaAutoPeso_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The setting is copied once at Load, so later changes to the global do not affect this
        ' form.
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

        Me.txtComanda.Focus()
    End Sub

    Private Sub CmdConfirmar_Click(sender As Object, e As EventArgs) Handles cmdConfirmar.Click
        ' Non-numeric or empty text keeps the form open and leaves pbComanda unchanged.
        If IsNumeric(Me.txtComanda.Text) Then
            pbComanda = Me.txtComanda.Text
            Me.Close()
        End If
    End Sub

    Private Sub TxtComanda_KeyDown(sender As Object, e As KeyEventArgs) Handles txtComanda.KeyDown
        If e.KeyCode = Keys.Enter Then
            If IsNumeric(Me.txtComanda.Text) Then
                pbComanda = Me.txtComanda.Text
                Me.Close()
            End If
        End If
    End Sub

    Public Sub AbrirTecladoVirtual()
        If fUtilizarTecladoVirtual Then
            ' Under Resume Next, a failed Process.Start is skipped silently, so fOSK still becomes
            ' True.
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Erro

            fOSK = True
        End If

        Me.txtComanda.Focus()
        Exit Sub

Erro:
        MsgBox("Função AbrirTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Erro")
    End Sub
End Class
