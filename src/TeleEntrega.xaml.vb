Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The simplified delivery order (glUsarTeleEntregaSimplificado): a customer's name and the date
''' and time of the delivery, with no register. Opened from the menu (pbFechar False), OK starts a
''' new delivery comanda; opened while its comanda is being closed (pbFechar True), OK only gives
''' the open order the name, date and time. VemBuscar is the same window for a pickup order.
''' </summary>
Public Class TeleEntrega
    Public pbFechar As Boolean

    ''' <summary>True in VemBuscar: the order is a pickup.</summary>
    Protected fVemBuscar As Boolean

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Background = pbVetImagensTelaPrincipal(54)
        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        If fVemBuscar Then lblTitulo.Content = "VEM BUSCAR"
        CarregaDataHoraPadrao()
        txtNome.Focus()
    End Sub

    ''' <summary>Today; from noon on, 15 minutes from now, before noon at 12:00.</summary>
    Public Sub CarregaDataHoraPadrao()
        Dim lEntrega As Date = If(Now.Hour >= 12, Now.AddMinutes(15), Today.AddHours(12))
        txtData.SelectedDate = lEntrega.Date
        txtHora.Text = lEntrega.ToString("HH:mm")
    End Sub

    ''' <summary>
    ''' Takes the order: a new comanda number for it unless pbFechar, then the name and the date
    ''' and time (which must be ahead) into the globals the sales screen and the closing read.
    ''' </summary>
    Public Sub OK()
        Dim lEntrega As Date

        If txtData.SelectedDate Is Nothing OrElse Not IsDate(txtHora.Text) Then
            ExibeMensagem("Hora inválida!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If
        lEntrega = txtData.SelectedDate.Value.Date + CDate(txtHora.Text).TimeOfDay
        If lEntrega < Now Then
            ExibeMensagem("Data/Hora de entrega menor que data/hora atual!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            Exit Sub
        End If

        If Not pbFechar Then
            pbComanda = BuscaProximaComandaTeleEntrega()
            pbComandaTeleEntrega = If(fVemBuscar, 0, pbComanda)
            pbComandaVemBuscar = If(fVemBuscar, pbComanda, 0)
            pbMesa = 0
            pbClienteComandaTeleEntregaVemBuscar = 0
            pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = 0
        End If
        pbNomeVemBuscarTeleEntrega = Trim(txtNome.Text)
        glDataEntregar = lEntrega.ToString("yyyy-MM-dd")
        glHoraEntregar = lEntrega.ToString("HH:mm")

        Close()
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        OK()
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Close()
    End Sub

    Private Sub TeleEntrega_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Enter Then
            OK()
        ElseIf e.Key = Key.Escape Then
            Close()
        End If
    End Sub
End Class
