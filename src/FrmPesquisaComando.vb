''' <summary>
''' Search-command dialog whose Close button simply closes it, while the Execute button hands the
''' work to frmPesquisaClasse.ExecutaComando and closes only when that returns True. On load it
''' copies the global virtual-keyboard setting into a field, which AbrirTecladoVirtual reads to
''' decide whether to launch the on-screen keyboard before focusing txtProcura.
''' </summary>
Public Class FrmPesquisaComando
    Private fOSK As Boolean
    Private fUtilizarTecladoVirtual As Boolean

    Private Sub cmdFechar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFechar.Click
        Me.Close()
    End Sub

    Private Sub cmdExecutar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExecutar.Click
        If frmPesquisaClasse.ExecutaComando() Then
            Me.Close()
        End If
    End Sub

    Private Sub FrmPesquisaComando_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The setting is read once per load, so later changes to the global are not seen by this
        ' instance.
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual
    End Sub

    Public Sub AbrirTecladoVirtual()
        If fUtilizarTecladoVirtual Then
            ' A failure to start osk.exe is swallowed here, so fOSK still becomes True and the
            ' Erro handler is not reached for it.
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Erro
            fOSK = True
        End If

        Me.txtProcura.Focus()
        Exit Sub

Erro:
        MsgBox("Função AbrirTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub

End Class
