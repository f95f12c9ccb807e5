Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The back-office settings of this terminal: its rows (Chave, Dado) of TouchTerminalConfig, where
''' the key is the global's name without "gl" and a flag is on when "1". Salvar keeps them and
''' loads them again (CarregaConfiguracaoRetaguarda).
''' </summary>
Public Class ConfiguracaoRetaguarda

    Private fConfiguracao As DataTable

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        fConfiguracao = CarregaTabelaConfiguracaoRetaguarda()
        GridConfiguracao.ItemsSource = fConfiguracao.DefaultView
    End Sub

    Private Sub CmdSalvar_Click(sender As Object, e As RoutedEventArgs) Handles cmdSalvar.Click
        GridConfiguracao.CommitEdit(Controls.DataGridEditingUnit.Row, True)

        If GravaConfiguracaoRetaguarda(fConfiguracao) Then
            CarregaConfiguracaoRetaguarda()
            Close()
        End If
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Close()
    End Sub

    Private Sub ConfiguracaoRetaguarda_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then Close()
    End Sub

End Class
