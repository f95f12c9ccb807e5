''' <summary>
''' Where the operator sets the service address. It is kept in the registry setting that
''' FrmLogin.CriaConexaoINI writes into Conexao.ini, and Conexao.ini is written again at once, so
''' the next connection check uses it.
''' </summary>
Public Class FrmCaminho
    Private Sub FrmCaminho_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtURL.Text = GetSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", "")
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        SaveSetting(Process.GetCurrentProcess.ProcessName, "Conexao", "ConexaoURL", Trim(txtURL.Text))
        FrmLogin.CriaConexaoINI()
        DialogResult = DialogResult.OK
    End Sub
End Class
