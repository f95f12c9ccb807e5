' Runs a WPF window that books tables in one area and shift for a named client. On load it settles
' the day, area and shift, reads the shift hours and turns them into a start and end date-time
' that may cross midnight. It then lists the area's active tables grouped by shape and capacity,
' each with the count still free. The user picks how many tables of each group, the party size,
' the time and the client. OK checks the name against existing bookings, confirms there are enough
' tables and that the time lies inside the shift, then inserts one ComandaReserva row per table;
' shared fields carry the shift window, the group list and the selected row between handlers.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports TouchTerminalVenda.DialogTypes
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports TouchTerminalVenda.CustomXaml

Public Class Reservar

    ''' <summary>
    ''' Booking day as text; it is read back with Convert.ToDateTime for every date built here and
    ''' is shown in the caption.
    ''' </summary>
    Public pbData As String
    ''' <summary>
    ''' Area and shift codes; every table and booking query filters by them.
    ''' </summary>
    Public pbAmbiente As Integer
    Public pbTurno As Integer


    ''' <summary>
    ''' Shift start and end as read from ComandaTurno. The first two characters are taken as the
    ''' hour, and both stay unset when the shift row is not found.
    ''' </summary>
    Private fHoraIni As String
    Private fHoraFim As String
    ''' <summary>
    ''' Seats in the tables currently chosen in the list (chosen count times capacity, summed); OK
    ''' refuses a party larger than this.
    ''' </summary>
    Private fMaxPessoas As Integer = 0
    ''' <summary>
    ''' Sum of the Capacidade of each listed group, rebuilt on every load of the list.
    ''' </summary>
    Private fMaxLugares As Integer = 0
    ''' <summary>
    ''' Seats still free in the area for this shift window (free tables times capacity). It caps the
    ''' party size, and at 0 no cap is applied.
    ''' </summary>
    Private fMaxDisponivel As Integer = 0

    ''' <summary>
    ''' Shift window as "yyyy-MM-dd " plus the shift time, built by MontaDataAgendamento; these
    ''' strings bound every booking query and the time check.
    ''' </summary>
    Private fDataIni As String
    Private fDataFim As String

    ''' <summary>
    ''' True only after this window tried to start the on-screen keyboard, so that closing the
    ''' keyboard hands focus to OK just once.
    ''' </summary>
    Private fOSK As Boolean
    Private fUtilizarTecladoVirtual As Boolean
    ''' <summary>
    ''' Holds one row per table shape and capacity, with the user's chosen count in Qtde and the
    ''' free count in QtdeMesas; it backs the list box through its default view.
    ''' </summary>
    Private ReadOnly mTblReserva As New CentralCompumate.Net.Recordset
    ''' <summary>
    ''' Row index of the list item last touched, taken from its RowNumber; the arrow and text
    ''' handlers use it to index both the DataTable and the list.
    ''' </summary>
    Private fPosition As Integer
    ''' <summary>
    ''' Set while the space key is down in a numeric box so the key is swallowed; cleared on key up.
    ''' </summary>
    Private fKeySpace As Boolean

    ''' <summary>
    ''' Suppresses the party-size TextChanged handler while the code itself writes the clamped
    ''' value.
    ''' </summary>
    Private fNaoAtualizar As Boolean = False


    ''' <summary>
    ''' Moves the caret to the end of the client name, starts the system on-screen keyboard when the
    ''' terminal is set to use one, and focuses the box. Resume Next ignores a failure to start the
    ''' process; only errors after it reach the message box.
    ''' </summary>
    Public Sub AbrirTecladoVirtual()
        txtCliente.SelectionStart = Len(txtCliente.Text)
        If fUtilizarTecladoVirtual Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handler
            fOSK = True
        End If
        txtCliente.Focus()
        Exit Sub
Err_Handler:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub

    ''' <summary>
    ''' Same steps as AbrirTecladoVirtual, applied to the notes box.
    ''' </summary>
    Public Sub AbrirTecladoVirtualOBS()
        txtOBS.SelectionStart = Len(txtOBS.Text)
        If fUtilizarTecladoVirtual Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handler
            fOSK = True
        End If
        txtOBS.Focus()
        Exit Sub
Err_Handler:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub

    ''' <summary>
    ''' Order matters here: the shift hours must be read before the window dates are built, and the
    ''' dates must exist before the table list is queried, since each step reads fields the previous
    ''' one sets.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Button and window backgrounds come from the shared image vector by fixed index.
        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        Background = pbVetImagensTelaPrincipal(54)

        imgDown.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Botoes\cmdDown.png")
        imgUP.Source = New ImageSourceConverter().ConvertFromString(glCommander.Path & "\Skin\Botoes\cmdUp.png")

        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

        ' Opened from the menu with no booking day set: the day is today, and the area and then the
        ' shift are picked first; without both there is nothing to book.
        If pbData = "" Then
            pbData = Today.ToShortDateString
            glAmbiente = 0
            glTurno = 0
            ' Both dialogs report back through glAmbiente and glTurno, which are zeroed first so a
            ' cancelled dialog leaves 0. The shift dialog opens only once an area was chosen.
            Dim lAmbiente As New AmbienteWindow With {.Owner = Me}
            lAmbiente.ShowDialog()
            If glAmbiente <> 0 Then
                Dim lTurno As New ShiftWindow With {.Owner = Me}
                lTurno.ShowDialog()
            End If
            pbAmbiente = glAmbiente
            pbTurno = glTurno
            If pbAmbiente = 0 Or pbTurno = 0 Then
                Me.Close()
                Exit Sub
            End If
        End If

        BuscaCarregaHorasTurno()

        ' Shows the shift start on a 12-hour clock. For example, "18:30" shows as 06:30 PM, "12:30"
        ' as 12:30 PM and "09:15" as 09:15 AM.
        Dim lHour As Integer = Strings.Left(fHoraIni, 2)
        ' The minute is the last two characters of the shift start, reformatted to two digits.
        txtMinuto.Text = Format(CInt(Right(fHoraIni, 2)), "00")


        If lHour >= 12 Then
            txtHora.Text = Format(If(lHour > 12, lHour - 12, lHour), "00")
            txtFormatoHora.Text = "PM"
        Else
            txtHora.Text = Format(lHour, "00")
            txtFormatoHora.Text = "AM"
        End If

        MontaDataAgendamento()
        CarregaOpcoes()

        ' The clock dialogs read and write the time through these globals, so they start from the
        ' value shown.
        glHora = CInt(txtHora.Text)
        glMinuto = CInt(txtMinuto.Text)

        ' No table is chosen yet, so the label shows the party size against 0 seats.
        AtualizaQtdePessoasReservaLabel()

        lblReservaOutLine.Text = "Reserva - " & pbData & " (" & fHoraIni & " - " & fHoraFim & ")"
    End Sub

    ''' <summary>
    ''' Checks in order that the party fits the seats of the chosen tables, that a client name is
    ''' given, and that no booking under the same name exists in the shift range. Only then does it
    ''' save, and it closes the window when saving reports success.
    ''' </summary>
    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        Dim mTblReservaExistente As New CentralCompumate.Net.Recordset
        ' Both labels are kept in step by AtualizaQtdePessoasReservaLabel. For example, 10 people
        ' against two four-seat tables (8 seats) is refused.
        If CInt(tbReserva_QtdePessoas.Text) > CInt(tbReserva_MaxQtdePessoas.Text) Then
            ExibeMensagem("Selecione a quantidade de mesas necessárias para " & tbReserva_QtdePessoas.Text & " pessoa(s)!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Alerta)
            Exit Sub
        End If
        If txtCliente.Text.Trim = "" Then
            ExibeMensagem("Informe um nome de Cliente!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Alerta)
            Exit Sub
        End If

        ' The duplicate-name range is built on the current date, joined with the last five
        ' characters of the window start and end. When the window crosses midnight the end moves
        ' to tomorrow, so a 20:00 to 02:00 shift searches from today 20:00 to tomorrow 02:00.
        Dim lData As DateTime = DateTime.Now
        Dim lDataIniSQL As String = lData.ToString("yyyy-MM-dd") & " " & Right(fDataIni, 5)
        Dim lDataIniCNV As DateTime = Convert.ToDateTime(fDataIni)
        Dim lDataFimCNV As DateTime = Convert.ToDateTime(fDataFim)
        Dim lDataFimSQL As String
        If lDataIniCNV.Day <> lDataFimCNV.Day Then
            lData = DateTime.Now
            lData = lData.AddDays(1)
            lDataFimSQL = lData.ToString("yyyy-MM-dd") & " " & Right(fDataFim, 5)
        Else
            lData = DateTime.Now
            lDataFimSQL = lData.ToString("yyyy-MM-dd") & " " & Right(fDataFim, 5)
        End If

        ' Matches the client name exactly; any row found blocks the new booking.
        mTblReservaExistente.OpenService("SELECT Cliente FROM ComandaReserva " &
                                "WHERE Cliente = " & ValorSQL(txtCliente.Text, CentralCompumate.Net.Recordset.TP.Texto) & " AND Agendamento BETWEEN " &
                                ValorSQL(lDataIniSQL, CentralCompumate.Net.Recordset.TP.Texto) & " AND " & ValorSQL(lDataFimSQL, CentralCompumate.Net.Recordset.TP.Texto), "ComandaReserva", "GERAL")
        If mTblReservaExistente.EOF() Then
            ' The window stays open when GravarReserva returns False, so the user can adjust the
            ' choices and retry.
            If GravarReserva() Then
                Me.Close()
            End If

        Else
            ExibeMensagem("Já existe reserva com este nome!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If
    End Sub

    ''' <summary>
    ''' Converts the 12-hour time to 24-hour form, checks that each chosen group has enough free
    ''' tables and that the time fits the shift, then inserts one row per table. It returns True
    ''' once at least one row was inserted.
    ''' </summary>
    Public Function GravarReserva() As Boolean
        Dim mTblVerificaMesa As New CentralCompumate.Net.Recordset
        Dim lHora As Integer = CInt(txtHora.Text)
        Dim lMesa As Integer
        Dim lAgenda As Boolean = True
        GravarReserva = False
        ' 12 AM becomes 0, 12 PM stays 12, and other PM hours add 12; for example 07 PM gives 19
        ' and 07 AM stays 7.
        If lHora = "12" Then
            If txtFormatoHora.Text = "AM" Then lHora = 0
        Else
            If txtFormatoHora.Text = "PM" Then lHora = lHora + 12
        End If

        Dim lMesaDisp As Boolean = False
        ' Stops at the first group that fails ReservarMesas, which shows its own message. lAgenda
        ' turns False only after a group passes, so it also stays True when the first chosen group
        ' fails.
        For lIndice As Integer = 0 To ListBoxReserva.Items.Count - 1
            If mTblReserva.DataTable.Rows(lIndice).Item("Qtde") > 0 Then

                lMesaDisp = ReservarMesas(mTblReserva.DataTable.Rows(lIndice).Item("Qtde"), pbAmbiente, mTblReserva.DataTable.Rows(lIndice).Item("Capacidade"), mTblReserva.DataTable.Rows(lIndice).Item("FormatoCodigo"))

                If lMesaDisp = False Then
                    Exit For
                Else
                    lAgenda = False
                End If
            End If
        Next

        ' Reached when no group was chosen, or when the first chosen group already failed.
        If lAgenda Then
            ExibeMensagem("Nenhuma Mesa Selecionada!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Exit Function
        End If

        If VerificaDataAgendamentoValida() Then

            ' lMesaDisp is False when a chosen group failed after an earlier one passed; then the
            ' list and labels are reloaded instead of saving.
            If lMesaDisp Then
                For lIndice As Integer = 0 To ListBoxReserva.Items.Count - 1
                    If mTblReserva.DataTable.Rows(lIndice).Item("Qtde") > 0 Then
                        ' Each table of a group gets its own row. RetornaProximaMesaGravar skips
                        ' tables that already have a booking inside the shift window, and the row
                        ' inserted for one table is dated inside that window after the time check.
                        ' That row keeps the same table from being picked again on the next pass.
                        For numero As Integer = 1 To mTblReserva.DataTable.Rows(lIndice).Item("Qtde")
                            lMesa = RetornaProximaMesaGravar(mTblReserva.DataTable.Rows(lIndice).Item("Capacidade"), mTblReserva.DataTable.Rows(lIndice).Item("FormatoCodigo"))
                            If lMesa > 0 Then

                                ' The day starts from pbData and moves forward only for an
                                ' after-midnight time, matching VerificaDataAgendamentoValida.
                                Dim lData As Date
                                lData = Convert.ToDateTime(pbData)

                                Dim lDataIniTemp As DateTime = Convert.ToDateTime(fDataIni)
                                Dim lDataFimTemp As DateTime = Convert.ToDateTime(fDataFim)

                                ' In a shift that crosses midnight, a time before the start hour
                                ' but within the end hour and minute belongs to the next day. With
                                ' a 20:00 to 02:00 shift, 01:45 moves to the next day and 21:00
                                ' does not.
                                If lDataIniTemp.Day <> lDataFimTemp.Day Then
                                    If lHora < lDataIniTemp.Hour And (lHora < lDataFimTemp.Hour Or (lHora = lDataFimTemp.Hour And CInt(txtMinuto.Text) <= lDataFimTemp.Minute)) Then
                                        lData = lData.AddDays(1)
                                    End If
                                End If

                                mTblVerificaMesa.Clear()
                                mTblVerificaMesa.Add("Ambiente", pbAmbiente, CentralCompumate.Net.Recordset.TP.tpInteger)
                                mTblVerificaMesa.Add("Turno", pbTurno, CentralCompumate.Net.Recordset.TP.tpInteger)
                                mTblVerificaMesa.Add("QtdePessoas", txtQtdePessoas.Text, CentralCompumate.Net.Recordset.TP.tpInteger)
                                ' Agendamento is written as yyyy-MM-dd HH:mm with the 24-hour
                                ' hour. QtdeMesas records how many tables of this group the
                                ' booking took, and every row carries the whole party in
                                ' QtdePessoas.
                                mTblVerificaMesa.Add("Agendamento", lData.Year & "-" & Format(lData.Month, "00") & "-" & Format(lData.Day, "00") & " " & Format(lHora, "00") & ":" & txtMinuto.Text, CentralCompumate.Net.Recordset.TP.tpDataHora)
                                mTblVerificaMesa.Add("Cliente", txtCliente.Text, CentralCompumate.Net.Recordset.TP.tpText)
                                mTblVerificaMesa.Add("Observacao", txtOBS.Text, CentralCompumate.Net.Recordset.TP.tpText)
                                mTblVerificaMesa.Add("Mesa", lMesa, CentralCompumate.Net.Recordset.TP.tpInteger)
                                mTblVerificaMesa.Add("QtdeMesas", mTblReserva.DataTable.Rows(lIndice).Item("Qtde"), CentralCompumate.Net.Recordset.TP.tpInteger)
                                mTblVerificaMesa.Add("Status", 1, CentralCompumate.Net.Recordset.TP.tpInteger)
                                glCommander.AtribuirDataOperador(mTblVerificaMesa)
                                ExecuteService("INSERT INTO ComandaReserva " & mTblVerificaMesa.Insert(), "GERAL", Guid.NewGuid)
                                GravarReserva = True
                            Else
                                ' A zero from the lookup shows this message and moves on to the
                                ' next table, so a partial save can still return True.
                                ExibeMensagem("Verifique! Mesa indisponível!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Critical)
                            End If

                        Next
                    End If
                Next

            Else
                ' Reloading recomputes the free counts and resets every chosen Qtde to 0 from a
                ' fresh query.
                Call CarregaOpcoes()
                Call AtualizaQtdePessoasReservaLabel()
            End If

        Else
            ExibeMensagem("Hora do agendamento não é válida para este turno!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If

    End Function

    ''' <summary>
    ''' Builds the shift window from pbData and the shift times. When the start hour is greater than
    ''' the end hour, the end falls on the next day: a 20:00 to 02:00 shift on day D gives D 20:00
    ''' to D+1 02:00, while 10:00 to 18:00 stays on D. Only the hour parts are compared, so equal
    ''' hours keep both ends on one day.
    ''' </summary>
    Public Sub MontaDataAgendamento()
        Dim lData As Date
        lData = Convert.ToDateTime(pbData)

        Dim HoraI As Integer = Strings.Left(fHoraIni, 2)
        Dim HoraF As Integer = Strings.Left(fHoraFim, 2)

        If HoraI > HoraF Then
            fDataIni = lData.Year & "-" & Format(lData.Month, "00") & "-" & Format(lData.Day, "00") & " " & fHoraIni
            lData = lData.AddDays(1)
            fDataFim = lData.Year & "-" & Format(lData.Month, "00") & "-" & Format(lData.Day, "00") & " " & fHoraFim
        Else
            fDataIni = lData.Year & "-" & Format(lData.Month, "00") & "-" & Format(lData.Day, "00") & " " & fHoraIni
            fDataFim = lData.Year & "-" & Format(lData.Month, "00") & "-" & Format(lData.Day, "00") & " " & fHoraFim
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the chosen time on pbData in 24-hour form and moves it to the next day when the
    ''' shift crosses midnight and the time lies at or before the shift end. It then accepts the
    ''' time only inside the window, ends included. For 20:00 to 02:00, 03:00 stays on day D before
    ''' 20:00 and is refused, while 02:00 moves to D+1, equals the end and is accepted.
    ''' </summary>
    Public Function VerificaDataAgendamentoValida() As Boolean
        Dim lDataIniCNV As DateTime = Convert.ToDateTime(fDataIni)
        Dim lDataFimCNV As DateTime = Convert.ToDateTime(fDataFim)

        Dim lHora As Integer = CInt(txtHora.Text)
        If lHora = "12" Then
            If txtFormatoHora.Text = "AM" Then lHora = 0
        Else
            If txtFormatoHora.Text = "PM" Then lHora = lHora + 12
        End If

        Dim lDataHoraComparacao As Date
        lDataHoraComparacao = Convert.ToDateTime(pbData)
        ' The hour is not padded here (for example "7:05"), and Convert.ToDateTime still reads it.
        lDataHoraComparacao = Convert.ToDateTime(lDataHoraComparacao.Year & "-" & Format(lDataHoraComparacao.Month, "00") & "-" & Format(lDataHoraComparacao.Day, "00") & " " & lHora & ":" & txtMinuto.Text)

        If lDataIniCNV.Day <> lDataFimCNV.Day Then
            If lHora < lDataIniCNV.Hour And (lHora < lDataFimCNV.Hour Or (lHora = lDataFimCNV.Hour And CInt(txtMinuto.Text) <= lDataFimCNV.Minute)) Then
                lDataHoraComparacao = lDataHoraComparacao.AddDays(1)
            End If
        End If

        VerificaDataAgendamentoValida = False
        If lDataHoraComparacao >= lDataIniCNV And lDataHoraComparacao <= lDataFimCNV Then
            VerificaDataAgendamentoValida = True
        End If
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal.
    ''' </summary>
    Private Function TextoSQL(ByVal byValor As Object) As String
        Return CStr(byValor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the code of one active table of the given capacity and shape in this area with no
    ''' booking in the shift window, or 0 when none is left. The NOT IN list removes every table
    ''' booked in the window, so Status and Turno work out to 0 for the remaining rows and the pick
    ''' is the lowest Codigo.
    ''' </summary>
    Public Function RetornaProximaMesaGravar(ByVal byCapacidade As Integer,
                                        ByVal byFormato As Integer) As Integer

        Dim lTblDados As New CentralCompumate.Net.Recordset

        glSQL3 = "Select top 1 Codigo, Status, Turno from ("
        glSQL3 = glSQL3 & "select ComandaMesa.Codigo, "
        glSQL3 = glSQL3 & "Case When (Agendamento between '" & TextoSQL(fDataIni) & "' and '" & TextoSQL(fDataFim) & "') then Isnull(ComandaReserva.Status, 0) else 0 End AS Status, "
        glSQL3 = glSQL3 & "Case When (Agendamento between '" & TextoSQL(fDataIni) & "' and '" & TextoSQL(fDataFim) & "') then Isnull(ComandaReserva.Turno, 0) Else 0 End AS Turno "
        glSQL3 = glSQL3 & "from ComandaMesa "
        glSQL3 = glSQL3 & "Left Join ComandaReserva on ComandaMesa.Codigo = ComandaReserva.Mesa and ComandaMesa.Ambiente = ComandaReserva.Ambiente "
        glSQL3 = glSQL3 & "Where Inativo = 0 "
        glSQL3 = glSQL3 & "and ComandaMesa.Capacidade = " & byCapacidade & " and ComandaMesa.Formato = " & byFormato & " and ComandaMesa.Ambiente = " & pbAmbiente & " "
        glSQL3 = glSQL3 & "and ComandaMesa.Codigo not in ( "
        glSQL3 = glSQL3 & "select distinct CR.Mesa From ComandaReserva CR "
        glSQL3 = glSQL3 & "Inner Join ComandaMesa CM on CM.Codigo = CR.Mesa and CR.Ambiente = CM.Ambiente "
        glSQL3 = glSQL3 & "Where Agendamento between '" & TextoSQL(fDataIni) & "' and '" & TextoSQL(fDataFim) & "') "
        glSQL3 = glSQL3 & ") T "
        glSQL3 = glSQL3 & "Order By status desc, Turno desc, Codigo "

        Try
            lTblDados.OpenService(glSQL3, "ComandaMesa", "GERAL")
        Catch err As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL3 & ") erro (" & err.Message & ")", True, "", "")
        End Try

        If Not lTblDados.EOF Then
            Return lTblDados.Fields("Codigo")
        Else
            Return 0
        End If
    End Function

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the start and end of shift pbTurno. When no row is found both fields stay unset, which
    ''' CarregaOpcoes treats as an unregistered shift because Nothing equals "" in a VB string
    ''' comparison.
    ''' </summary>
    Public Sub BuscaCarregaHorasTurno()

        Dim lSQL As String
        Dim mTblDados As New CentralCompumate.Net.Recordset

        glSQL2 = "Select HoraInicial, HoraFinal from ComandaTurno Where Codigo = " & ValorSQL(pbTurno, CentralCompumate.Net.Recordset.TP.Numerico)
        Try
            mTblDados.OpenService(glSQL2, "ComandaTurno", "GERAL")
        Catch err As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL2 & ") erro (" & err.Message & ")", True, "", "")
        End Try

        If Not mTblDados.EOF Then
            fHoraIni = mTblDados.Fields("HoraInicial")
            fHoraFim = mTblDados.Fields("HoraFinal")
        End If
    End Sub

    ''' <summary>
    ''' Fills mTblReserva with one row per shape and capacity of the area's active tables and
    ''' subtracts the tables already booked in this shift and window. It then drops groups with none
    ''' left, renumbers RowNumber, binds the list and shows the free-seat total as the maximum
    ''' capacity.
    ''' </summary>
    Public Sub CarregaOpcoes()

        If fHoraIni = "" Then
            ExibeMensagem("Turno não cadastrado ou com erro!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Alerta)
            Exit Sub
        End If

        Dim mTblReservaAux As New CentralCompumate.Net.Recordset
        Dim lListaLinhasDeletar As New List(Of Integer)

        ' Qtde starts at 0 as the user's choice; BAIXO, CIMA and Arquivo carry image paths for the
        ' list rows, with Arquivo chosen by table shape.
        glSQL2 = "select 0 as Qtde, 0 as RowNumber, '" & TextoSQL(pbVetImagensTelaPrincipal(63).ImageSource.UriSource.LocalPath) & "' as BAIXO, '" & TextoSQL(pbVetImagensTelaPrincipal(64).ImageSource.UriSource.LocalPath) & "' as CIMA, "
        glSQL2 = glSQL2 & "Count(0) as QtdeMesas, "
        glSQL2 = glSQL2 & "Case ComandaMesa.Formato When 0 Then 'Quadrada(s)' When 1 Then 'Retangular(es)' When 2 then 'Redonda(s)' End As Formato, "
        glSQL2 = glSQL2 & "ComandaMesa.Formato as FormatoCodigo, "
        glSQL2 = glSQL2 & "ComandaMesa.Capacidade, "
        glSQL2 = glSQL2 & "Case ComandaMesa.Formato When 0 then '" & TextoSQL(glCommander.Path) & "\Skin\Botoes\mesa_quadrada.png' When 1 then '" & TextoSQL(glCommander.Path) & "\Skin\Botoes\mesa_retangular.png' When 2 then '" & TextoSQL(glCommander.Path) & "\Skin\Botoes\mesa_redonda.png' End AS Arquivo "
        glSQL2 = glSQL2 & "From ComandaMesa "
        glSQL2 = glSQL2 & "Where ComandaMesa.Inativo = 0 "
        glSQL2 = glSQL2 & "and ComandaMesa.Ambiente = " & pbAmbiente & " "
        glSQL2 = glSQL2 & "Group By ComandaMesa.Formato, ComandaMesa.Capacidade "

        Try
            mTblReserva.OpenService(glSQL2, "ComandaMesa", "GERAL")
        Catch err As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL2 & ") erro (" & err.Message & ")", True, "", "")
        End Try

        fMaxLugares = 0
        fMaxDisponivel = 0
        Dim lRowNumber As Integer
        While Not mTblReserva.EOF
            ' RowNumber mirrors the row's position so the list controls can find their row.
            mTblReserva.Fields("RowNumber") = lRowNumber
            lRowNumber += 1

            fMaxLugares += mTblReserva.Fields("Capacidade")

            ' Gives one result row per reserved table and QtdeMesas value of this group, and
            ' QtdeMesasReservadas counts the booking rows in each.
            glSQL3 = "Select Count(0) as QtdeMesasReservadas "
            glSQL3 = glSQL3 & "From ComandaReserva "
            glSQL3 = glSQL3 & "Inner Join ComandaMesa on ComandaMesa.Codigo = ComandaReserva.Mesa and ComandaMesa.Ambiente = ComandaReserva.Ambiente "
            glSQL3 = glSQL3 & "Where ComandaMesa.Inativo = 0 and ComandaMesa.Ambiente = " & pbAmbiente & " "
            glSQL3 = glSQL3 & "And ComandaReserva.Turno = " & pbTurno & " and Agendamento between '" & TextoSQL(fDataIni) & "' and '" & TextoSQL(fDataFim) & "' "
            glSQL3 = glSQL3 & "and ComandaMesa.Formato = " & mTblReserva.Fields("FormatoCodigo") & " and ComandaMesa.Capacidade = " & mTblReserva.Fields("Capacidade") & " "
            glSQL3 = glSQL3 & "Group By ComandaMesa.Formato, ComandaMesa.Capacidade, ComandaReserva.Mesa, ComandaReserva.Ambiente, ComandaReserva.QtdeMesas "

            Try
                mTblReservaAux.OpenService(glSQL3, "ComandaReserva", "GERAL")
            Catch err As Exception
                glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL3 & ") erro (" & err.Message & ")", True, "", "")
            End Try

            If Not mTblReservaAux.EOF Then
                ' Subtracts the first row's count times the number of rows. For example, two
                ' booked tables with one row each remove 1 × 2 = 2, so a group of 5 shows 3 free.
                mTblReserva.Fields("QtdeMesas") = mTblReserva.Fields("QtdeMesas") - (mTblReservaAux.Fields("QtdeMesasReservadas") * mTblReservaAux.RecordCount)
            End If

            ' Only a count of exactly 0 marks the group for removal, and removal waits until the
            ' loop ends so the cursor walk is not disturbed.
            If mTblReserva.Fields("QtdeMesas") = 0 Then
                lListaLinhasDeletar.Add(lRowNumber - 1)
            End If

            ' For example, 3 free four-seat tables and 2 free two-seat tables give 16.
            fMaxDisponivel += mTblReserva.Fields("QtdeMesas") * mTblReserva.Fields("Capacidade")
            mTblReserva.MoveNext()
        End While
        txtCapacidadeMaxima.Text = fMaxDisponivel

        ' Rows are removed from the highest index down so the lower indexes still to be removed
        ' stay valid.
        For lLinha As Integer = lListaLinhasDeletar.Count - 1 To 0 Step -1
            mTblReserva.DataTable.Rows.RemoveAt(lListaLinhasDeletar.ElementAt(lLinha))
        Next

        mTblReserva.MoveFirst()

        ' Renumbers after the removals so RowNumber again equals the DataTable index that the
        ' handlers use.
        For lIndice As Integer = 0 To mTblReserva.RecordCount - 1
            mTblReserva.AbsolutePosition = lIndice
            mTblReserva.Fields("RowNumber") = lIndice
        Next

        ' An empty list closes the window, and the binding below still runs.
        If mTblReserva.RecordCount = 0 Then
            ExibeMensagem("Nenhuma Mesa disponível para essa data/turno/ambiente !", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            Me.Close()
        End If

        ' The list shows the DataTable's default view, so item i and DataTable row i are the same
        ' row while the view is unsorted.
        ListBoxReserva.ItemsSource = mTblReserva.DataTable.DefaultView
    End Sub

    ''' <summary>
    ''' Same steps as the other AbrirTecladoVirtual forms, for any text box; the list and party-size
    ''' boxes use it.
    ''' </summary>
    Public Sub AbrirTecladoVirtual(ByVal byTXT As TextBox)
        byTXT.SelectionStart = Len(byTXT.Text)
        If fUtilizarTecladoVirtual Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo Err_Handler
            fOSK = True
        End If
        byTXT.Focus()
        Exit Sub
Err_Handler:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub

    ''' <summary>
    ''' Kills every running process named osk, ignoring failures, and hands focus to OK only when
    ''' this window started the keyboard.
    ''' </summary>
    Public Sub FecharTecladoVirtual()
        Dim laProc As Process() = Process.GetProcessesByName("osk")
        On Error Resume Next
        For Each laP As Process In laProc
            laP.Kill()
        Next
        On Error GoTo Err_Handler
        If fOSK Then
            fOSK = False
            cmdOK.Focus()
        End If
        Exit Sub
Err_Handler:
        MsgBox("Função FecharTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, vbCritical, "Erro")
    End Sub

    Private Sub Reservar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape works as Cancel and closes the window.
        If e.Key = Key.Escape Then Call CmdCancelar_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Opening the keyboard and selecting all lets the next digit replace the shown count.
    ''' </summary>
    Private Sub TxtQtdePessoas_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Call AbrirTecladoVirtual(sender)
        Dim ltb As TextBox = sender
        ltb.SelectAll()
    End Sub

    Private Sub TxtQtdePessoas_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Rejects any typed text that contains a non-digit.
        e.Handled = Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub

    Private Sub TxtQtdePessoas_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If Not fKeySpace Then
        End If
        fKeySpace = False
    End Sub

    ''' <summary>
    ''' Space is blocked here because a WPF TextBox does not pass it through PreviewTextInput.
    ''' </summary>
    Private Sub TxtQtdePessoas_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Space Then
            e.Handled = True
            fKeySpace = True
        End If
    End Sub

    Private Sub MudaFormatoHora()
        If txtFormatoHora.Text = "AM" Then
            txtFormatoHora.Text = "PM"
        Else
            txtFormatoHora.Text = "AM"
        End If
    End Sub

    ''' <summary>
    ''' The Relogio dialog reads and writes the time through glHora and glMinuto, and pbTipo 1 picks
    ''' minutes. The border stays red while the modal dialog is open.
    ''' </summary>
    Private Sub AbreRelogioMinutos()
        Dim lJanRel As Relogio
        glHora = CInt(txtHora.Text)
        glMinuto = CInt(txtMinuto.Text)
        brdMinuto.Background = Brushes.Red
        lJanRel = New Relogio With {.Owner = Me, .pbTipo = 1}
        lJanRel.ShowDialog()
        txtMinuto.Text = Format(glMinuto, "00")
        brdMinuto.Background = Brushes.Transparent
    End Sub

    ''' <summary>
    ''' pbTipo 0 picks hours; the box shows whatever the dialog leaves in glHora, formatted to two
    ''' digits.
    ''' </summary>
    Private Sub AbreRelogioHoras()
        Dim lJanRel As Relogio
        glHora = CInt(txtHora.Text)
        glMinuto = CInt(txtMinuto.Text)
        brdHora.Background = Brushes.Red
        lJanRel = New Relogio With {.Owner = Me, .pbTipo = 0}
        lJanRel.ShowDialog()
        txtHora.Text = Format(glHora, "00")
        brdHora.Background = Brushes.Transparent
    End Sub

    Private Sub CmdFormatoHora_Click(sender As Object, e As RoutedEventArgs)
        Call MudaFormatoHora()
    End Sub

    Private Sub CmdMinuto_Click(sender As Object, e As RoutedEventArgs)
        Call AbreRelogioMinutos()
    End Sub

    Private Sub CmdHora_Click(sender As Object, e As RoutedEventArgs)
        Call AbreRelogioHoras()
    End Sub

    ''' <summary>
    ''' Runs on every change of the party size, including those the arrow buttons make. An empty box
    ''' becomes 0 with its text selected, and the label update is skipped while the label field is
    ''' still Nothing.
    ''' </summary>
    Private Sub TxtQtdePessoas_TextChanged(sender As Object, e As TextChangedEventArgs)
        If fNaoAtualizar Then Exit Sub

        If txtQtdePessoas.Text = "" Then
            txtQtdePessoas.Text = "0"
            txtQtdePessoas.SelectAll()
        End If

        If tbReserva_QtdePessoas IsNot Nothing Then Call AtualizaQtdePessoasReservaLabel()

        If VerificaMaximoDisponivelUltrapassado() Then

        End If
    End Sub

    Private Sub CmdDOWN_QtdePessoas_Click(sender As Object, e As RoutedEventArgs)
        If CInt(txtQtdePessoas.Text) > 0 Then
            ' Never goes below 0; this text change also runs TxtQtdePessoas_TextChanged.
            txtQtdePessoas.Text = CInt(txtQtdePessoas.Text) - 1
        End If

        Call AtualizaQtdePessoasReservaLabel()
    End Sub

    ''' <summary>
    ''' Clamps the party size to the free seats. The test is greater-or-equal, so reaching the
    ''' maximum exactly also shows the message: with 16 free, typing 16 warns and keeps 16, and
    ''' typing 20 warns and sets 16. With 0 free seats counted, nothing is clamped, and
    ''' fNaoAtualizar keeps the write from re-entering TextChanged.
    ''' </summary>
    Public Function VerificaMaximoDisponivelUltrapassado() As Boolean
        VerificaMaximoDisponivelUltrapassado = False

        If CInt(txtQtdePessoas.Text) >= fMaxDisponivel And fMaxDisponivel > 0 Then
            ExibeMensagem("Máximo " & fMaxDisponivel & " lugares disponíveis!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
            fNaoAtualizar = True
            txtQtdePessoas.Text = fMaxDisponivel
            fNaoAtualizar = False
            VerificaMaximoDisponivelUltrapassado = True
        End If
    End Function


    Private Sub CmdUP_QtdePessoas_Click(sender As Object, e As RoutedEventArgs)
        ' The check runs before the increment, so a party already at the maximum is not raised;
        ' otherwise the 999 cap applies.
        If VerificaMaximoDisponivelUltrapassado() Then Exit Sub
        If CInt(txtQtdePessoas.Text) < 999 Then
            txtQtdePessoas.Text = CInt(txtQtdePessoas.Text) + 1
        End If
        Call AtualizaQtdePessoasReservaLabel()

    End Sub

    ''' <summary>
    ''' These two labels are what CmdOK_Click compares: the party size against the seats of the
    ''' chosen tables.
    ''' </summary>
    Public Sub AtualizaQtdePessoasReservaLabel()
        tbReserva_QtdePessoas.Text = txtQtdePessoas.Text
        tbReserva_MaxQtdePessoas.Text = fMaxPessoas
    End Sub

    ''' <summary>
    ''' fPosition was set by the button's PreviewMouseLeftButtonUp, which WPF raises before Click,
    ''' so it points at this item's row. The chosen count rises by one, up to the group's free count
    ''' and never past 99.
    ''' </summary>
    Private Sub CmdCima_Click(sender As Object, e As RoutedEventArgs)
        Dim lValor As Integer = ListBoxReserva.Items.GetItemAt(fPosition)("Qtde")

        If mTblReserva.DataTable.Rows(fPosition).Item("Qtde") = mTblReserva.DataTable.Rows(fPosition).Item("QtdeMesas") Then
            Exit Sub
        End If

        ' Writes both the DataTable row and the list item, which the default view maps to the same
        ' row.
        mTblReserva.DataTable.Rows(fPosition).Item("Qtde") = IIf(lValor < 99, lValor + 1, lValor)
        ListBoxReserva.Items.GetItemAt(fPosition)("Qtde") = IIf(lValor < 99, lValor + 1, lValor)

        ' For example, two four-seat tables and one two-seat table chosen give 4×2 + 2×1 = 10
        ' seats.
        fMaxPessoas = RetornaMaxPessoas()
        AtualizaQtdePessoasReservaLabel()
    End Sub

    ''' <summary>
    ''' Checks that a group has enough tables for the requested count, showing its own message when
    ''' it does not. It counts tables whose joined booking row is free with shift 0, which includes
    ''' tables with no booking at all, then subtracts the free rows of this shift.
    ''' </summary>
    Public Function ReservarMesas(ByVal byQtdeDaMesaAReservar As Integer,
                                  ByVal byAmbiente As Integer,
                                  ByVal byCapacidade As Integer,
                                  ByVal byFormato As Integer) As Boolean
        Dim mTblMesaDisponivel As New CentralCompumate.Net.Recordset

        ReservarMesas = True

        glSQL3 = "Select Codigo, Status, Turno from ("
        glSQL3 = glSQL3 & "select ComandaMesa.Codigo, Isnull(ComandaReserva.Status, 0) as Status, Isnull(ComandaReserva.Turno, 0) as Turno "
        glSQL3 = glSQL3 & "from ComandaMesa "
        glSQL3 = glSQL3 & "Left Join ComandaReserva on ComandaMesa.Codigo = ComandaReserva.Mesa and ComandaMesa.Ambiente = ComandaReserva.Ambiente "
        glSQL3 = glSQL3 & "Where Inativo = 0 "
        glSQL3 = glSQL3 & "and ComandaMesa.Capacidade = " & byCapacidade & " and ComandaMesa.Formato = " & byFormato & " and ComandaMesa.Ambiente = " & byAmbiente & " "
        glSQL3 = glSQL3 & ") T Where Status = 0 and Turno = "

        ' First the tables with no booking at all, then those of this shift whose booking is free.
        Try
            mTblMesaDisponivel.OpenService(glSQL3 & "0", "ComandaMesa", "GERAL")
        Catch err As Exception
            glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL3 & ") erro (" & err.Message & ")", True, "", "")
        End Try

        If Not mTblMesaDisponivel.EOF Then
            ' Saved before the recordset is reused, because the second OpenService replaces this
            ' result.
            Dim qtdeInicial As Integer = mTblMesaDisponivel.RecordCount

            Try
                mTblMesaDisponivel.OpenService(glSQL3 & ValorSQL(pbTurno, CentralCompumate.Net.Recordset.TP.Numerico), "ComandaMesa", "GERAL")
            Catch err As Exception
                glCommander.GravarLog("Erro executando ExSql Comando (" & glSQL3 & ") erro (" & err.Message & ")", True, "", "")
            End Try

            If Not mTblMesaDisponivel.EOF Then
                ' For example, 6 rows for shift 0 and 2 for this shift leave 4, enough for a
                ' request of 3. When the second query finds no rows, the check passes without
                ' comparing.
                If (qtdeInicial - mTblMesaDisponivel.RecordCount) >= byQtdeDaMesaAReservar Then
                Else
                    ReservarMesas = False
                    ExibeMensagem("Não há mesas suficientes com essa capacidade e com esse formato!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
                End If
            End If
        Else
            ReservarMesas = False
            ExibeMensagem("Todas as mesas com essa capacidade e com esse formato já foram reservadas!", TipoMensagemMSGBOX.OK, TipoMensagemIconeMSGBOX.Informacao)
        End If
    End Function

    ''' <summary>
    ''' Sums Qtde times Capacidade over the list rows; the list count bounds the loop because the
    ''' list shows the same rows as the DataTable.
    ''' </summary>
    Public Function RetornaMaxPessoas() As Integer
        RetornaMaxPessoas = 0
        For lIndice As Integer = 0 To ListBoxReserva.Items.Count - 1
            RetornaMaxPessoas = RetornaMaxPessoas + (mTblReserva.DataTable.Rows(lIndice).Item("Qtde") * mTblReserva.DataTable.Rows(lIndice).Item("Capacidade"))
        Next
    End Function

    Private Sub CmdCima_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Records the clicked item's row before Click runs.
        fPosition = sender.datacontext("RowNumber")
    End Sub

    ''' <summary>
    ''' Lowers the chosen count of the clicked group by one, never below 0, then recomputes the
    ''' seats.
    ''' </summary>
    Private Sub CmdBaixo_Click(sender As Object, e As RoutedEventArgs)
        Dim lValor As Integer = ListBoxReserva.Items.GetItemAt(fPosition)("Qtde")

        mTblReserva.DataTable.Rows(fPosition).Item("Qtde") = IIf(lValor > 0, lValor - 1, lValor)
        ListBoxReserva.Items.GetItemAt(fPosition)("Qtde") = IIf(lValor > 0, lValor - 1, lValor)

        fMaxPessoas = RetornaMaxPessoas()
        AtualizaQtdePessoasReservaLabel()
    End Sub

    Private Sub CmdBaixo_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        fPosition = sender.datacontext("RowNumber")
    End Sub

    Private Sub TxtQtdeItemLista_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Opens the keyboard and remembers the row of this item's text box.
        Call AbrirTecladoVirtual(sender)
        fPosition = sender.datacontext("RowNumber")
        Dim ltb As TextBox = sender
        ltb.SelectAll()
    End Sub

    Private Sub TxtQtdeItemLista_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        e.Handled = Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub

    Private Sub TxtQtdeItemLista_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If Not fKeySpace Then
        End If
        fKeySpace = False
    End Sub

    Private Sub TxtQtdeItemLista_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Space Then
            e.Handled = True
            fKeySpace = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps a typed table count between 0 and the group's free count: an empty box becomes 0, and
    ''' 5 typed in a group with 3 free stores 3. The seat total and labels are then recomputed, and
    ''' the caret moves to the end unless the text is 0.
    ''' </summary>
    Private Sub TxtQtdeItemLista_TextChanged(sender As Object, e As TextChangedEventArgs)

        Dim ltb As TextBox = sender

        fPosition = sender.datacontext("RowNumber")
        If ltb.Text = "" Then
            ltb.Text = "0"
            ltb.SelectAll()
        End If

        If CInt(ltb.Text) > mTblReserva.DataTable.Rows(fPosition).Item("QtdeMesas") Then
            mTblReserva.DataTable.Rows(fPosition).Item("Qtde") = mTblReserva.DataTable.Rows(fPosition).Item("QtdeMesas")
            ListBoxReserva.Items.GetItemAt(fPosition)("Qtde") = mTblReserva.DataTable.Rows(fPosition).Item("QtdeMesas")
        Else
            mTblReserva.DataTable.Rows(fPosition).Item("Qtde") = CInt(ltb.Text)
            ListBoxReserva.Items.GetItemAt(fPosition)("Qtde") = CInt(ltb.Text)
        End If

        fMaxPessoas = RetornaMaxPessoas()
        AtualizaQtdePessoasReservaLabel()

        If Not ltb.Text.Equals("0") Then
            ltb.SelectionStart = ltb.Text.Length
        End If
    End Sub

    Private Sub TxtCliente_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub TxtCliente_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Leaving the name box closes the on-screen keyboard, and the notes box does the same
        ' below.
        Call FecharTecladoVirtual()
    End Sub

    Private Sub TxtOBS_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub TxtOBS_LostFocus(sender As Object, e As RoutedEventArgs)
        Call FecharTecladoVirtual()
    End Sub
End Class
