' A booking-details window: the caller fills the pb fields before showing it, and on load it
' displays the booking and lists the booked tables and the four possible statuses. The load steps
' must run in this order. BuscaCarregaHorasTurno sets the shift hours, which MontaDataAgendamento
' turns into a date window. CarregaOpcoes uses that window to load the rows and read their current
' status, which CarregaStatus then marks. On OK, the status flagged in the list is written to
' every matching row, or the booking is deleted on confirmation, and the window closes.
Imports CentralCompumate.Net
Imports System.Windows.Controls
Imports System.Windows
Imports System.Diagnostics

Public Class ReservaInfo

    Public pbData As String
    Public pbAmbiente As Integer
    Public pbTurno As Integer
    ''' <summary>
    ''' Used only for the weekday name in txtData; the date window is built from pbData instead.
    ''' </summary>
    Public pbAgendamento As Date
    Public pbAgendamentoData As String
    Public pbAgendamentoHora As String
    Public pbCliente As String
    Public pbQtdePessoas As Integer
    Public pbObs As String
    Public pbStatus As Integer
    ''' <summary>
    ''' Status read from the first booking row in CarregaOpcoes; stays 0 (LIVRE) when no row is
    ''' found.
    ''' </summary>
    Private fStatus As Integer
    Private fHoraIni As String
    Private fHoraFim As String
    ''' <summary>
    ''' Start and end of the search window: the year-month-day date followed by the shift hour text,
    ''' used in both CarregaOpcoes and WhereReserva.
    ''' </summary>
    Private fDataIni As String
    Private fDataFim As String

    Private fOSK As Boolean
    Private fUtilizarTecladoVirtual As Boolean
    ''' <summary>
    ''' Kept as a field because ListBoxReserva stays bound to its DataView after CarregaOpcoes
    ''' returns.
    ''' </summary>
    Private ReadOnly mTblReserva As New Recordset

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.cmdOK.Background = pbVetImagensTelaPrincipal(18)
        Me.Background = pbVetImagensTelaPrincipal(54)

        Me.txtNome.Text = Me.pbCliente
        ' The weekday comes from the current culture and is turned into proper case, so the date
        ' shows with its weekday name in brackets.
        Me.txtData.Text = Me.pbAgendamentoData & " (" & StrConv(Me.pbAgendamento.ToString("dddd"), VbStrConv.ProperCase) & ")"
        Me.txtHora.Text = Me.pbAgendamentoHora
        Me.txtQtdePessoas.Text = Me.pbQtdePessoas
        Me.txtObservacao.Text = Me.pbObs

        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

        BuscaCarregaHorasTurno()
        MontaDataAgendamento()
        CarregaOpcoes()
        CarregaStatus()

    End Sub

    Public Sub CarregaStatus()

        Dim loTbl As New Recordset

        glSQL2 = "Select 0 As Selecionado, Status, StatusNome, StatusCor From ( "
        glSQL2 = glSQL2 & "(select 0 as Status, 'LIVRE' as StatusNome, 'Green' as StatusCor) UNION ALL "
        glSQL2 = glSQL2 & "(Select 1 as Status, 'RESERVADA'  as StatusNome, 'Red' as StatusCor) UNION ALL "
        glSQL2 = glSQL2 & "(Select 2 as Status, 'LIMPEZA'  as StatusNome, 'Yellow' as StatusCor) UNION ALL "
        glSQL2 = glSQL2 & "(Select 3 as Status, 'OCUPADA' as StatusNome, 'Blue' as StatusCor) "
        glSQL2 = glSQL2 & ") T "

        ' The query reads no table: the four statuses are constant rows, all starting with
        ' Selecionado = 0.
        loTbl.OpenService(glSQL2, "Status", "GERAL", False, True, 0)

        Me.ListBoxStatus.ItemsSource = loTbl.DataTable.DefaultView
        For Each loItem In Me.ListBoxStatus.Items
            ' Flags the row whose code equals fStatus, so the current status appears selected;
            ' with no booking rows fStatus is 0 and LIVRE is flagged.
            If Me.fStatus = loItem("Status") Then
                loItem("Selecionado") = 1
            End If
        Next

    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click

        AtualizarStatus()

    End Sub

    Public Sub MontaDataAgendamento()

        ' Parsed with the current culture before the hour check, so pbData must be a valid date
        ' string even when the shift is missing.
        Dim loDtAgend As Date = Convert.ToDateTime(pbData)

        ' VB treats Nothing as equal to "", so this also exits when no shift row was found and the
        ' hours were never set.
        If fHoraIni = "" Or fHoraFim = "" Then Exit Sub

        ' Only the first two characters are read as the hour. A shift from 18:00 to 02:00 gives 18
        ' > 2, so it ends on the next day. Equal hours take the same-day branch.
        Dim lIntHoraIni As Integer = Strings.Left(fHoraIni, 2)
        Dim lIntHoraFim As Integer = Strings.Left(fHoraFim, 2)

        If lIntHoraIni > lIntHoraFim Then

            ' Turno atravessa a meia-noite: a hora final fica no dia seguinte
            Me.fDataIni = loDtAgend.Year & "-" & Format(loDtAgend.Month, "00") & "-" & Format(loDtAgend.Day, "00") & " " & fHoraIni
            loDtAgend = loDtAgend.AddDays(1)
            Me.fDataFim = loDtAgend.Year & "-" & Format(loDtAgend.Month, "00") & "-" & Format(loDtAgend.Day, "00") & " " & fHoraFim

        Else

            Me.fDataIni = loDtAgend.Year & "-" & Format(loDtAgend.Month, "00") & "-" & Format(loDtAgend.Day, "00") & " " & fHoraIni
            Me.fDataFim = loDtAgend.Year & "-" & Format(loDtAgend.Month, "00") & "-" & Format(loDtAgend.Day, "00") & " " & fHoraFim

        End If

    End Sub

    Public Sub BuscaCarregaHorasTurno()

        Dim loTbl As New Recordset

        ' With no matching shift, fHoraIni and fHoraFim keep their earlier values, Nothing on
        ' first load.
        loTbl.OpenService("Select HoraInicial, HoraFinal from ComandaTurno Where Codigo = " & Me.pbTurno, "ComandaTurno", "GERAL", False, True, 0)

        If Not loTbl.EOF Then
            fHoraIni = loTbl.Fields("HoraInicial")
            fHoraFim = loTbl.Fields("HoraFinal")
        End If

        loTbl.dispose
        loTbl = Nothing

    End Sub

    Public Sub AtualizarStatus()

        Dim lIntStatus As Integer = -1
        Dim loTbl As New Recordset
        Dim lWhere As String = WhereReserva()

        ' The first flagged row wins; if none is flagged, lIntStatus stays -1 and ends in the
        ' final Else branch.
        For Each loItem In Me.ListBoxStatus.Items
            If loItem("Selecionado") = 1 Then
                lIntStatus = loItem("Status")
                Exit For
            End If
        Next

        ' Verificar se mudou o status

        If Not Me.pbStatus = lIntStatus Then

            ' Only statuses above 0 are written, to every row matching lWhere.
            If lIntStatus > 0 Then

                loTbl.Add("", Nothing, Recordset.TP.Texto)
                loTbl.Add("Status", lIntStatus, Recordset.TP.Numero)

                ' The column list is passed to glCommander.AtribuirDataOperador before
                ' loTbl.Update(False) turns it into the SET text.
                glCommander.AtribuirDataOperador(loTbl)

                Service.ExecuteService("UPDATE ComandaReserva " & loTbl.Update(False) & lWhere, "GERAL", Guid.NewGuid(), False, True)

            ElseIf lIntStatus = 0 Then

                ' Status 0 (LIVRE) means the tables are free again, so choosing it deletes the
                ' booking instead of updating it, but only after confirmation.
                If ExibeMensagem("ATENÇÃO! Confirma Cancelamento/Exclusão da Reserva?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                    ExcluirReserva()
                End If

            Else

                ExibeMensagem("Status NÃO pode ser alterado!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)

            End If

        End If

        ' Runs whether or not anything changed or the user declined the deletion.
        Me.Close()

    End Sub

    ''' <summary>
    ''' The rows of this booking. This filter matches the Where clause in CarregaOpcoes; keep them
    ''' identical so the UPDATE and the DELETE reach exactly the listed rows.
    ''' </summary>
    Private Function WhereReserva() As String
        Return "Where ComandaReserva.Ambiente = " & pbAmbiente & " And ComandaReserva.Turno = " & pbTurno & " And ComandaReserva.CLiente = '" & Replace(pbCliente, "'", "''") & "' " &
               "And ComandaReserva.Agendamento Between '" & fDataIni & "' and '" & fDataFim & "' "
    End Function

    ''' <summary>Deletes the booking: its rows free the tables again.</summary>
    Private Sub ExcluirReserva()
        Service.ExclusaoService("ComandaReserva", WhereReserva())
    End Sub

    Public Sub CarregaOpcoes()

        ' An empty start hour means MontaDataAgendamento left fDataIni and fDataFim unset, so no
        ' query is run.
        If fHoraIni = "" Then
            ExibeMensagem("Turno não cadastrado ou com erro!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
            Exit Sub
        End If

        Dim loTbl As New Recordset
        Dim loLstMapaSelecionadas As New List(Of Integer)

        glSQL2 = "select ComandaReserva.Ambiente, ComandaReserva.Turno, ComandaReserva.QtdePessoas, ComandaReserva.Agendamento, ComandaReserva.Cliente, ComandaReserva.Observacao, ComandaReserva.QtdeMesas, ComandaReserva.Status, " &
                "Case ComandaMesa.Formato When 0 Then 'Quadrada(s)' When 1 Then 'Retangular(es)' When 2 then 'Redonda(s)' End As Formato, ComandaMesa.Formato as FormatoCodigo, ComandaMesa.Capacidade, "

        ' Each row gets an image file under glCommander.Path chosen by table format 0, 1 or 2; any
        ' other format yields NULL.
        glSQL2 = glSQL2 & "Case ComandaMesa.Formato When 0 then '" & glCommander.Path & "\Skin\Botoes\mesa_quadrada.png' When 1 then '" & glCommander.Path & "\Skin\Botoes\mesa_retangular.png' When 2 then '" & glCommander.Path & "\Skin\Botoes\mesa_redonda.png' End AS Arquivo "


        ' The inner join drops tables that are inactive or in another room. The grouping turns the
        ' rows into one line per booking field set, table format and capacity, and that is the
        ' list bound below.
        glSQL2 = glSQL2 & "From ComandaReserva " &
                        "Inner Join ComandaMesa on ComandaMesa.Codigo = ComandaReserva.Mesa " &
                        "And ComandaReserva.Ambiente = ComandaMesa.Ambiente And ComandaMesa.Inativo = 0 " &
                        "Where ComandaReserva.Ambiente = " & pbAmbiente & " And ComandaReserva.Turno = " & pbTurno & " And ComandaReserva.CLiente = '" & Replace(pbCliente, "'", "''") & "' " &
                        "And ComandaReserva.Agendamento Between '" & fDataIni & "' and '" & fDataFim & "' " &
                        "Group By ComandaReserva.Ambiente, ComandaReserva.Turno, ComandaReserva.QtdePessoas, ComandaReserva.Agendamento, ComandaReserva.Cliente, ComandaReserva.Observacao, ComandaReserva.QtdeMesas, ComandaReserva.Status, ComandaMesa.Formato, ComandaMesa.Capacidade "

        mTblReserva.OpenService(glSQL2, "ComandaReserva", "GERAL", False, True, 0)

        Me.ListBoxReserva.ItemsSource = mTblReserva.DataTable.DefaultView

        If Not mTblReserva.EOF Then
            ' Only the first row is read, so with mixed statuses the first one returned decides
            ' the preselected status.
            fStatus = mTblReserva.Fields("Status")
        End If

    End Sub

    Public Sub AbrirTecladoVirtual(byTXT As TextBox)

        ' Places the caret at the end of the existing text before focusing.
        byTXT.SelectionStart = Len(byTXT.Text)

        If fUtilizarTecladoVirtual Then
            ' A failure to start osk.exe is ignored, and fOSK is still set to True; errors after
            ' this point go to Err_Handle.
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handle
            fOSK = True
        End If

        byTXT.Focus()

        Exit Sub

Err_Handle:

        MsgBox("Função AbrirTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")

    End Sub

    Public Sub FecharTecladoVirtual()

        ' Every running process named osk is killed, including one that this window did not start,
        ' and kill errors are ignored.
        Dim loProcessOSK() As Process = System.Diagnostics.Process.GetProcessesByName("osk")
        On Error Resume Next

        For Each loP As Process In loProcessOSK
            loP.Kill()
        Next

        On Error GoTo Err_Handle

        ' Focus moves to cmdOK only when this window opened the keyboard.
        If Me.fOSK Then
            Me.fOSK = False
            Me.cmdOK.Focus()
        End If

        Exit Sub

Err_Handle:

        MsgBox("Função FecharTecladoVirtual" & vbCrLf & "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")

    End Sub

    Private Sub ReservaInfo_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Ao apertar ESC fecha a janela
        If e.Key = Input.Key.Escape Then

            Me.Close()

        End If

    End Sub

    Private Sub CmdCancelarReserva_Click(sender As Object, e As RoutedEventArgs)

        If ExibeMensagem("ATENÇÃO! Confirma Cancelamento/Exclusão da Reserva?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then

            Dim lIntStatus As Integer = -1

            ' Same first-flagged-row rule as AtualizarStatus: -1 means no status is flagged and
            ' blocks the deletion. Any flagged status allows it.
            For Each loItem In Me.ListBoxStatus.Items
                If loItem("Selecionado") = 1 Then
                    lIntStatus = loItem("Status")
                    Exit For
                End If
            Next

            If lIntStatus < 0 Then
                ExibeMensagem("Reserva NÃO pode ser excluída!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
            Else
                ExcluirReserva()
            End If

            ' The window closes only on the confirmed path; declining leaves it open.
            Me.Close()

        End If

    End Sub

End Class
