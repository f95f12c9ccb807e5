' Shows the active rows of ComandaAmbiente as a touch list, marks the row whose Codigo equals
' pbCodigoAmbiente as selected and bold, and closes after a row is touched, storing that row's
' code in glAmbiente. pbCodigoAmbiente must be set before the window loads, because Window_Loaded
' calls CarregaOpcoes. Cancel and Escape close the window without touching glAmbiente.
Imports System.Windows
Imports System.Windows.Input
Imports TouchTerminalVenda.CustomXaml
Imports TouchTerminalVenda.clsConstantes

Public Class AmbienteWindow

    Public pbCodigoAmbiente As Integer

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)

        Me.Background = pbVetImagensTelaPrincipal(54)

        CarregaOpcoes()
    End Sub
    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub
    Public Function RetornaOpcaoAmbiente() As String

        ' The result is an empty string when no row is marked; otherwise it is the first row with
        ' Selecionado = 1.
        RetornaOpcaoAmbiente = ""

        For Each lItem In ListBoxAmbiente.Items
            If lItem("Selecionado") = 1 Then
                RetornaOpcaoAmbiente = lItem("Codigo")
                Exit For
            End If
        Next

    End Function
    Public Sub CarregaOpcoes()

        Dim objRst As New CentralCompumate.Net.Recordset

        ' The constant columns give each row editable Selecionado, Sublinhado, CorLetra and
        ' FontWeight fields, and only rows with Inativo = 0 are listed.
        glSQL2 = "Select 0 as Selecionado, '' as Sublinhado, '#FF000000' as CorLetra, 'Normal' as FontWeight, " &
        "Codigo, Descricao From ComandaAmbiente Where Inativo = 0"
        objRst.OpenService(glSQL2, "ComandaAmbiente", "GERAL", False, True, 0)
        ListBoxAmbiente.ItemsSource = objRst.DataTable.DefaultView

        Dim lCont As Integer = 0
        ' The items are rows of the DataView, so assigning their fields writes into the loaded
        ' DataTable.
        For Each lItem In ListBoxAmbiente.Items

            If pbCodigoAmbiente = lItem("Codigo") Then
                lItem("Selecionado") = 1
                lItem("FontWeight") = "Bold"
            End If

            lCont = lCont + 1

        Next

    End Sub
    Private Sub Ambiente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CmdCancelar_Click(sender, e)
        End If
    End Sub

    Private Sub ItemButton_Click(sender As Object, e As RoutedEventArgs)

        ' The touched row is the one chosen.
        For Each lItem In ListBoxAmbiente.Items
            ' Clearing every other row leaves exactly one marked row for RetornaOpcaoAmbiente to
            ' return.
            lItem("Selecionado") = If(lItem Is sender.DataContext, 1, 0)
        Next
        glAmbiente = CInt(RetornaOpcaoAmbiente())
        Close()

    End Sub

End Class
