' Lets the user pick a shift from a touch list. On load, active shifts from ComandaTurno fill
' ListBoxTurno, and the row whose Codigo equals pbCodigoTurno is pre-marked selected and bold, so
' pbCodigoTurno must be set before the window loads. Touching a row stores its code in glTurno and
' closes the window, while Cancel or Escape close it without changing glTurno.
Imports CentralCompumate.Net
Imports System.Data.SqlClient
Imports Toast
Imports MessagingToolkit.Barcode
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports TouchTerminalVenda.CustomXaml

''' <summary>
''' Interação lógica para Turno.xaml
''' </summary>
Partial Public Class ShiftWindow

    Public pbCodigoTurno%
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        Turno.Background = pbVetImagensTelaPrincipal(54)
        CarregaOpcoes()
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the Codigo of the first row whose Selecionado is 1, or an empty string when no row
    ''' is marked.
    ''' </summary>
    Public Function RetornaOpcaoTurno() As String

        RetornaOpcaoTurno = ""

        For Each item In ListBoxTurno.Items

            If item("Selecionado") = 1 Then
                RetornaOpcaoTurno = item("Codigo")
                Exit Function
            End If

        Next

    End Function

    Public Sub CarregaOpcoes()

        Dim RstOpcao As New Recordset
        Dim I%

        ' A blank description shows only the hours, e.g. "08:00 - 14:00"; otherwise it becomes
        ' "(08:00 - 14:00) Morning". Every row starts unselected, black and normal weight.
        glSQL2 = "Select 0 as Selecionado, '' as Sublinhado, '#FF000000' as CorLetra, 'Normal' as FontWeight, Codigo, Descricao as Turno, HoraInicial, HoraFinal, Case LTRIM(RTRIM(Descricao)) When '' Then HoraInicial + ' - ' + HoraFinal Else '(' + HoraInicial + ' - ' + HoraFinal + ') ' + Descricao End as Descricao From ComandaTurno Where Inativo = 0"

        OpenService(RstOpcao, glSQL2, "Opcoes", "GERAL", False, True, 0)
        ListBoxTurno.ItemsSource = RstOpcao.DataTable.DefaultView

        I% = 0

        For Each Item In ListBoxTurno.Items
            ' Only the matching row changes; all other rows keep the query's defaults.
            If pbCodigoTurno = Item("Codigo") Then
                Item("Selecionado") = 1
                Item("FontWeight") = "Bold"
            End If
            I% = I% + 1
        Next

    End Sub

    Private Sub Turno_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Escape Then
            CmdCancelar_Click(sender, e)
        End If

    End Sub


    Private Sub ItemButton_Click(sender As Object, e As RoutedEventArgs)
        ' The touched row is the one chosen.
        For Each item In ListBoxTurno.Items
            ' Clearing the other rows leaves only the touched row marked, so RetornaOpcaoTurno
            ' returns its code.
            item("Selecionado") = If(item Is sender.DataContext, 1, 0)
        Next
        glTurno = RetornaOpcaoTurno()
        Me.Close()
    End Sub
End Class
