''' <summary>
''' Shortcut-key help list whose tree is rebuilt on every activation from pbNomeTela, which the
''' caller must set before showing it. Only a match with frmClienteClasse's name adds the F2, F3, F5
''' and ESC entries. Enter on a node, a double-click or a direct key press all go through
''' ProcessaEvento, which closes this form and forwards the matching key to
''' frmClienteClasse.ProcessaEvento.
''' </summary>
Public Class FrmTeclasAtalho
    Public pbNomeTela As String

    Private Sub FrmTeclasAtalho_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        CarregaList()
    End Sub

    Private Sub FrmTeclasAtalho_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Disposing on close means a closed instance cannot be shown again, so a new one is needed
        ' each time.
        Me.Dispose()
    End Sub

    Private Sub FrmTeclasAtalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Up) Then
            If TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then
            Else
            End If
        ElseIf (e.KeyCode = Keys.Return) Then
            If TypeOf Me.ActiveControl Is TextBoxEx.TextBoxEx Then
            Else
            End If
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub CarregaList()
        Call tvMenu.Nodes.Clear()
        Call tvMenu.Nodes.Add("F1", "F1  - Ajuda do Sistema")

        If pbNomeTela = frmClienteClasse.Name Then
            Call tvMenu.Nodes.Add("F2", "F2  - Novo")
            Call tvMenu.Nodes.Add("F3", "F3  - Salvar")
            Call tvMenu.Nodes.Add("F5", "F5  - Alterar")
            Call tvMenu.Nodes.Add("ESC", "ESC - Desfazer/Sair")
            Me.Height = 140

        End If

    End Sub

    Private Sub TvMenu_KeyDown(sender As Object, e As KeyEventArgs) Handles tvMenu.KeyDown
        If e.KeyCode = Keys.Return Then
            ' Node names match the keys given in CarregaList, such as "F2", so they hit the string
            ' labels in ProcessaEvento.
            If Me.tvMenu.SelectedNode IsNot Nothing Then Call ProcessaEvento(Me.tvMenu.SelectedNode.Name)
        Else
            ' The Keys value is converted implicitly to its numeric text, so pressing F2 passes
            ' "113", which matches the Keys.F2 label.
            Call ProcessaEvento(e.KeyCode)
        End If
    End Sub

    Private Sub TvMenu_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvMenu.NodeMouseDoubleClick
        Call ProcessaEvento(e.Node.Name)
    End Sub

    Private Sub ProcessaEvento(ByVal byNome As String)
        If pbNomeTela = frmClienteClasse.Name Then
            Select Case byNome
                Case "F2", Keys.F2
                    ' The dialog is closed, and so disposed, before the key is forwarded, so the
                    ' client form handles the key without this list still open.
                    Me.Close()
                    Call frmClienteClasse.ProcessaEvento(Keys.F2)
                Case "F3", Keys.F3
                    Me.Close()
                    Call frmClienteClasse.ProcessaEvento(Keys.F3)
                Case "F5", Keys.F5
                    Me.Close()
                    Call frmClienteClasse.ProcessaEvento(Keys.F5)
            End Select
        End If
    End Sub
End Class
