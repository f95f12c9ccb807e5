' Lets the user enter a comanda number and a table number with an on-screen keypad or the
' keyboard, checks them against the database, and returns the result through the shared pbComanda
' and pbMesa values before closing. Keypad buttons and digit key-ups both go through
' AtualizaNumero, which writes to whichever field fFoco selects. NumeroObrigatorio and
' MesaObrigatorio switch that target and its highlight. Each text box is copied into an outlined
' overlay box by its TextChanged handler. OK, Enter in the table box, and Enter in the number box
' when no table is required all reach ClicOK, which validates the number, handles blocked, open
' and closed comandas, and writes the shared values only while fConfirma stays True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CentralCompumate.Net
Partial Public Class ComandaMesa

    ''' <summary>
    ''' Shared by every MSGToastJanela call so that validation messages appear inside myGrid of this
    ''' window.
    ''' </summary>
    Private ReadOnly fToast As New Toast.Toast
    ''' <summary>
    ''' Holds the comanda number as digits are appended. ClicOK reloads it from txtNumero, so the
    ''' box text is what finally counts.
    ''' </summary>
    Private fNumero As Double
    ''' <summary>
    ''' Holds the table number being typed. As an Integer it depends on the MaxLength guard in
    ''' AtualizaNumero to keep the number of appended digits bounded.
    ''' </summary>
    Private fMesa As Integer
    ''' <summary>
    ''' Set to False only when a table change is refused, and reset at the start and end of each OK.
    ''' </summary>
    Private fConfirma As Boolean = True
    ''' <summary>
    ''' Selects the keypad target: 0 is the comanda number box and any other value is the table box.
    ''' Only NumeroObrigatorio and MesaObrigatorio set it.
    ''' </summary>
    Private fFoco As Byte


    'BOTÕES DOS NÚMEROS*****************************************
    Private Sub CmdNum1_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum1.Click
        AtualizaNumero(1)
    End Sub

    Private Sub CmdNum2_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum2.Click
        AtualizaNumero(2)
    End Sub

    Private Sub CmdNum3_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum3.Click
        AtualizaNumero(3)
    End Sub

    Private Sub CmdNum4_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum4.Click
        AtualizaNumero(4)
    End Sub

    Private Sub CmdNum5_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum5.Click
        AtualizaNumero(5)
    End Sub

    Private Sub CmdNum6_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum6.Click
        AtualizaNumero(6)
    End Sub

    Private Sub CmdNum7_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum7.Click
        AtualizaNumero(7)
    End Sub

    Private Sub CmdNum8_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum8.Click
        AtualizaNumero(8)
    End Sub

    Private Sub CmdNum9_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum9.Click
        AtualizaNumero(9)
    End Sub

    Private Sub CmdNum0_Click(sender As Object, e As RoutedEventArgs) Handles cmdNum0.Click
        AtualizaNumero(0)
    End Sub

    ''' <summary>
    ''' The X button clears the active field instead of adding a digit. The 0 passed here is ignored
    ''' because byApagar is True.
    ''' </summary>
    Private Sub CmdNumX_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumX.Click
        AtualizaNumero(0, True)
    End Sub
    '----------------------------------------------------------

    Sub AtualizaNumero(byNumero As Double, Optional byApagar As Boolean = False)

        ' A full box rejects new digits, but clearing is always allowed, so X still works when the
        ' box is at MaxLength.
        If fFoco = 0 Then
            If txtNumero.GetLineLength(0) >= txtNumero.MaxLength And Not byApagar Then
                Exit Sub
            End If
        Else
            If txtMesa.GetLineLength(0) >= txtMesa.MaxLength And Not byApagar Then
                Exit Sub
            End If
        End If

        ' Clearing the number box also zeroes pbComanda, so the comanda chosen earlier no longer
        ' counts as current.
        If byApagar Then
            If fFoco = 0 Then
                fNumero = 0
                txtNumero.Text = ""
                pbComanda = 0
            Else
                fMesa = 0
                txtMesa.Text = ""
            End If
        Else
            ' Digits are appended by joining the strings and converting the result back to a
            ' number. For example, 12 followed by 3 gives "123", which becomes 123, and 0 followed
            ' by 5 gives "05", which becomes 5, so leading zeros never build up.
            If fFoco = 0 Then
                fNumero = fNumero.ToString & byNumero.ToString
                txtNumero.Text = fNumero
            Else
                fMesa = fMesa.ToString & byNumero.ToString
                txtMesa.Text = fMesa
            End If
        End If

    End Sub

    ''' <summary>
    ''' When the window receives focus, focus goes back to the box that fFoco marks as active.
    ''' </summary>
    Private Sub ComandaMesa_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        If fFoco = 0 Then
            txtNumero.Focus()
        Else
            txtMesa.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Keypad and window images come from fixed positions in the shared image array. The two
    ''' outline boxes get the outlined font style that the TextChanged mirrors rely on.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cmdNum0.Background = pbVetImagensTelaPrincipal(3)
        cmdNum1.Background = pbVetImagensTelaPrincipal(4)
        cmdNum2.Background = pbVetImagensTelaPrincipal(5)
        cmdNum3.Background = pbVetImagensTelaPrincipal(6)
        cmdNum4.Background = pbVetImagensTelaPrincipal(7)
        cmdNum5.Background = pbVetImagensTelaPrincipal(8)
        cmdNum6.Background = pbVetImagensTelaPrincipal(9)
        cmdNum7.Background = pbVetImagensTelaPrincipal(10)
        cmdNum8.Background = pbVetImagensTelaPrincipal(11)
        cmdNum9.Background = pbVetImagensTelaPrincipal(12)
        cmdNumX.Background = pbVetImagensTelaPrincipal(13)
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        Window.Background = pbVetImagensTelaPrincipal(15)
        pbFormPrincipal.AplicaEstiloFonteOutlined(txtNumeroOutLine)
        pbFormPrincipal.AplicaEstiloFonteOutlined(txtMesaOutLine)

        ' The window opens with the comanda number box as the active field.
        NumeroObrigatorio()
        LimpaNomeCliente()

    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ConfirmaComandaMesa()
    End Sub

    Sub ConfirmaComandaMesa()

        ClicOK()

    End Sub

    ''' <summary>
    ''' After Enter is released in the table box, focus moves to the OK button.
    ''' </summary>
    Private Sub Window_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp

        If txtMesa.IsFocused Then
            If e.Key = Key.Enter Then
                cmdOK.Focus()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Cancel zeroes the shared comanda and table values before closing. Escape in
    ''' ComandaMesa_PreviewKeyDown closes without doing this.
    ''' </summary>
    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click

        pbComanda = 0
        pbMesa = 0
        pbClienteComandaTeleEntregaVemBuscar = 0
        pbClienteComandaTeleEntregaVemBuscar = 0

        Close()

    End Sub
    '-------------------------------------------------------------------

    Private Sub TxtNumero_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumero.GotFocus

        ' Keeps the end of long numbers visible when the box receives focus.
        txtNumero.ScrollToEnd()

    End Sub

    Private Sub TxtMesa_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtMesa.GotFocus

        txtMesa.ScrollToEnd()

    End Sub

    ''' <summary>
    ''' When a table is required, Enter here moves input to the table box instead of confirming
    ''' right away.
    ''' </summary>
    Private Sub TxtNumero_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.KeyDown

        If e.Key = Key.Enter Then
            If glMesaObrigatorio Then
                MesaObrigatorio()
            Else
                ConfirmaComandaMesa()
            End If
        End If

    End Sub

    Private Sub TxtMesa_KeyDown(sender As Object, e As KeyEventArgs) Handles txtMesa.KeyDown

        If e.Key = Key.Enter Then
            If txtMesa.Text <> "" Then
                ' Passing the text through Double drops leading zeros, so "007" becomes "7" before
                ' ClicOK reads it.
                txtMesa.Text = Convert.ToDouble(glCommander.ValNull(txtMesa.Text, "**")).ToString 'não deixar os zeros à esquerda
                txtMesaOutLine.Text = txtMesa.Text
            End If

            ClicOK()
        End If

    End Sub

    ''' <summary>
    ''' The key filter runs first and places the caret at the end. Backspace is then handled here by
    ''' editing the text directly.
    ''' </summary>
    Private Sub TxtNumero_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.PreviewKeyDown

        Preview_Numero_Mesa(txtNumero, e)

        If e.Key = Key.Back Then
            If txtNumero.Text <> "" Then
                ' The text is normalized through Double and then its last character is cut, based
                ' on the original length. For example, "123" becomes "12", and "007" normalizes to
                ' "7" and stays "7" because Mid allows a length beyond the end.
                txtNumero.Text = Mid(Convert.ToDouble(txtNumero.Text).ToString, 1, Len(txtNumero.Text) - 1)
                txtNumeroOutLine.Text = txtNumero.Text
                fNumero = glCommander.ValNull(txtNumero.Text, "**")
            End If
        End If

    End Sub

    Private Sub TxtMesa_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtMesa.PreviewKeyDown

        Preview_Numero_Mesa(txtMesa, e)

        If e.Key = Key.Back Then
            If txtMesa.Text <> "" Then
                txtMesa.Text = Mid(Convert.ToDouble(txtMesa.Text).ToString, 1, Len(txtMesa.Text) - 1)
                txtMesaOutLine.Text = txtMesa.Text
                fMesa = glCommander.ValNull(txtMesa.Text, "**")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shared key filter for both boxes, called with either text box. Pressing Shift alone blocks
    ''' every key, which stops shifted digits from producing symbols.
    ''' </summary>
    Sub Preview_Numero_Mesa(mObj, e)

        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            e.Handled = True
            Return
        End If

        ' Only digits from the top row and numeric keypad, Delete, Backspace and Enter are let
        ' through. Any other key is marked handled so the box ignores it.
        Dim bPermitido As Boolean = False
        Select Case e.Key
            Case Key.NumPad1
                bPermitido = True
            Case Key.NumPad2
                bPermitido = True
            Case Key.NumPad3
                bPermitido = True
            Case Key.NumPad4
                bPermitido = True
            Case Key.NumPad5
                bPermitido = True
            Case Key.NumPad6
                bPermitido = True
            Case Key.NumPad7
                bPermitido = True
            Case Key.NumPad8
                bPermitido = True
            Case Key.NumPad9
                bPermitido = True
            Case Key.NumPad0
                bPermitido = True
            Case Key.D1
                bPermitido = True
            Case Key.D2
                bPermitido = True
            Case Key.D3
                bPermitido = True
            Case Key.D4
                bPermitido = True
            Case Key.D5
                bPermitido = True
            Case Key.D6
                bPermitido = True
            Case Key.D7
                bPermitido = True
            Case Key.D8
                bPermitido = True
            Case Key.D9
                bPermitido = True
            Case Key.D0
                bPermitido = True
            Case Key.Delete
                bPermitido = True
            Case Key.Back
                bPermitido = True
            Case Key.Enter
                bPermitido = True
            Case Else
        End Select

        ' TextBox.Select starts at the end of the text, so a permitted key always acts at the end
        ' and never in the middle.
        Dim Posicao As Integer = mObj.Text.Length
        mObj.Select(Posicao, Posicao)

        e.Handled = Not bPermitido

    End Sub

    ''' <summary>
    ''' Both TextChanged handlers copy the text into the outlined overlay, which keeps it in sync
    ''' whether the text came from typing, the keypad or code.
    ''' </summary>
    Private Sub TxtNumero_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNumero.TextChanged

        txtNumeroOutLine.Text = txtNumero.Text

    End Sub

    Private Sub TxtMesa_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtMesa.TextChanged

        txtMesaOutLine.Text = txtMesa.Text

    End Sub

    ''' <summary>
    ''' The overlays only display text. If one receives focus, focus goes to the real input box
    ''' beneath it.
    ''' </summary>
    Private Sub TxtNumeroOutLine_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumeroOutLine.GotFocus

        txtNumero.Focus()

    End Sub

    Private Sub TxtMesaOutLine_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtMesaOutLine.GotFocus

        txtMesa.Focus()

    End Sub

    ''' <summary>
    ''' Returns True when the number appears in either the ComandaTeleEntrega table or the
    ''' ComandaVemBuscar table. ClicOK uses this to waive the required table for those comandas.
    ''' </summary>
    Function VerificaComandaTeleOuVemBuscar(byComanda As Double) As Boolean

        VerificaComandaTeleOuVemBuscar = False

        Dim rsComandaTeleEntrega As New Recordset
        Dim lcComando As String

        ' UNION ALL gathers matching rows from both tables into one result, so one EOF test
        ' answers for both.
        lcComando = "select ComandaTeleEntrega as Comanda from ComandaTeleEntrega where ComandaTeleEntrega = " & byComanda & " "
        lcComando = lcComando & "union all "
        lcComando = lcComando & "select ComandaVemBuscar as Comanda from ComandaVemBuscar where ComandaVemBuscar = " & byComanda & " "

        rsComandaTeleEntrega.OpenService(lcComando, "ComandaTeleEntrega", "GERAL", False, True, 0)

        If Not rsComandaTeleEntrega.EOF Then
            VerificaComandaTeleOuVemBuscar = True
        End If

    End Function

    ''' <summary>
    ''' Central confirmation step. It returns early without touching pbComanda or pbMesa on a
    ''' missing required table, a blocked comanda or a refused table change. Otherwise it commits
    ''' fNumero and fMesa, and it closes the window when ok is still True.
    ''' </summary>
    Sub ClicOK()

        Dim rsComista As New Recordset
        Dim ok As Boolean = True
        fConfirma = True
        ' The fields are reloaded from the boxes because typed text does not go through
        ' AtualizaNumero.
        fMesa = glCommander.ValNull(txtMesa.Text, "**")
        fNumero = glCommander.ValNull(txtNumero.Text, "**")

        ' A table of 0 is rejected only when a table is required, the requirement is not deferred
        ' to closing, and the comanda is not a delivery or pickup comanda.
        If glMesaObrigatorio Then
            If Not glMesaObrigatorioNoFechamento Then
                If glCommander.ValNull(txtMesa.Text, "**") = 0 And Not VerificaComandaTeleOuVemBuscar(glCommander.ValNull(txtNumero.Text, "**")) Then
                    MSGToastJanela(myGrid, fToast, "Mesa obrigatório!", Toast.Toast.ToastDuration.DIALOGO, 36, 300, 80, New Thickness(0, -20, 0, -19))
                    MesaObrigatorio()
                    Exit Sub
                End If
            End If
        End If

        ' Empty text is not numeric, so an empty box ends up in the "must be numeric" branch at
        ' the bottom.
        If IsNumeric(txtNumero.Text) Then
            ' Lookups run only for a positive number that differs from the current pbComanda.
            ' Re-entering the current comanda goes to the Else branch, which just accepts it.
            If Not pbComanda = txtNumero.Text And txtNumero.Text > 0 Then
                ' The number must pass CalculateCheckSum before anything else. A failure clears
                ' the box and shows the EAN validation message.
                If CalculateCheckSum(txtNumero.Text, True) Then
                    If txtNumero.Text > 9999999 Then
                        txtNumero.Text = ""
                        fNumero = 0
                        ok = False
                        MSGToastJanela(myGrid, fToast, "Número da comanda não pode ser maior do que 9999999!", Toast.Toast.ToastDuration.DIALOGO, 36, 470, 180, New Thickness(0, -20, 0, -19))
                        txtNumero.Focus()
                    Else
                        ' pbComanda is set early because the blocked, existence and open or closed
                        ' checks all read it.
                        pbComanda = txtNumero.Text
                        If VerificaComandaMenorIdade(pbComanda) Then
                        End If
                        ' A blocked comanda resets everything, returns focus to the number box and
                        ' exits before the commit step.
                        If VerificaComandaBloqueada(pbComanda) Then
                            ExibeMensagem("Comanda " & pbComanda & " Bloqueada!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                            pbComanda = 0
                            fNumero = 0
                            txtNumero.Text = ""
                            txtNumeroOutLine.Text = ""

                            NumeroObrigatorio()

                            Exit Sub
                        End If
                        If ComandaExiste(pbComanda) Then
                            ' With an empty table box, the table is taken from
                            ' RetornaMesaComandaFechada(pbComanda, 1).
                            If txtMesa.Text.Trim = "" Then
                                fMesa = RetornaMesaComandaFechada(pbComanda, 1)
                            End If
                            ' For an open comanda, the stored table (argument 0) is compared with
                            ' the entered one. For example, stored 5 and entered 8 asks to change
                            ' from 5 to 8, while entered 5 keeps 5.
                            If ComandaAberta(pbComanda) Then
                                Dim lnMesa As Double
                                lnMesa = RetornaMesaComandaFechada(pbComanda, 0)
                                If lnMesa <> fMesa Then
                                    If Not ExibeMensagem("Mesa " & lnMesa & " será alterada para Mesa " & fMesa & vbCrLf & "Confirma alteração?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                                        ' A refused change leaves fConfirma False until the next
                                        ' ClicOK, so nothing is committed here.
                                        fConfirma = False
                                        pbComanda = 0
                                        pbMesa = 0
                                        Exit Sub
                                    End If
                                Else
                                    ' An explicit "0" keeps table 0 even when it matches.
                                    ' Otherwise the stored table is used.
                                    If txtMesa.Text = "0" Then
                                        fMesa = 0
                                    Else
                                        fMesa = lnMesa
                                    End If
                                End If
                                AbrirComanda(fMesa)
                            Else
                                ' A closed comanda can be reopened after confirmation. It then
                                ' goes through the same table comparison, but reads the stored
                                ' table with argument 1.
                                If ComandaFechada(pbComanda) Then
                                    If ExibeMensagem("Comanda (" & pbComanda & ") já está encerrada." & vbCrLf & "Deseja reabrir a comanda?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                                        Dim lnMesa As Double
                                        lnMesa = RetornaMesaComandaFechada(pbComanda, 1)
                                        If lnMesa <> fMesa Then
                                            If Not ExibeMensagem("Mesa " & lnMesa & " será alterada para Mesa " & fMesa & vbCrLf & "Confirma alteração?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                                                fConfirma = False
                                                pbComanda = 0
                                                pbMesa = 0
                                                Exit Sub
                                            End If
                                        Else
                                            If txtMesa.Text = "0" Then
                                                fMesa = 0
                                            Else
                                                fMesa = lnMesa
                                            End If
                                        End If
                                        AbrirComanda(fMesa)
                                    Else
                                        ' Declining to reopen zeroes everything, but ok stays
                                        ' True, so the window still closes with comanda 0 and
                                        ' table 0.
                                        fNumero = 0
                                        fMesa = 0
                                        pbMesa = 0
                                        pbComanda = 0
                                        pbComandaTeleEntrega = 0
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    txtNumero.Text = ""
                    fNumero = 0
                    ok = False
                    MSGToastJanela(myGrid, fToast, "Valor digitado inválido, validação EAN!", Toast.Toast.ToastDuration.DIALOGO, 36, 470, 100, New Thickness(0, -20, 0, -19))
                    txtNumero.Focus()
                End If
            Else
                ' This branch is reached for a number of 0 or below, or one equal to pbComanda.
                ' Only a positive number passes without the lookups.
                If Not txtNumero.Text > 0 Then
                    txtNumero.Text = ""
                    fNumero = 0
                    ok = False
                    MSGToastJanela(myGrid, fToast, "Valor digitado inválido, número da comanda deve ser maior que zero (0)!", Toast.Toast.ToastDuration.DIALOGO, 36, 470, 180, New Thickness(0, -20, 0, -19))
                    NumeroObrigatorio()
                    txtNumero.Focus()
                Else
                    ok = True
                End If
            End If
        Else
            txtNumero.Text = ""
            fNumero = 0
            ok = False
            MSGToastJanela(myGrid, fToast, "Valor digitado inválido, Valor deve ser numérico!", Toast.Toast.ToastDuration.DIALOGO, 36, 470, 100, New Thickness(0, -20, 0, -19))
            txtNumero.Focus()
        End If

        ' This is the only place where a successful run publishes the result. A comanda that does
        ' not exist in the database is committed as typed.
        If fConfirma Then
            pbComanda = fNumero
            pbMesa = fMesa
        End If
        ' Restored here so the next ClicOK starts from True even if nothing else resets it.
        fConfirma = True

        If ok Then
            ' For a comanda that is not a delivery comanda, the delivery date is set to today and
            ' the time to a fixed "12:00" before closing.
            If pbComandaTeleEntrega = 0 Then
                glDataEntregar = Now.ToString("yyyy-MM-dd")
                glHoraEntregar = "12:00"
            End If

            Close()
        End If

    End Sub

    ''' <summary>
    ''' Makes the comanda number box the keypad target, shows its highlight and hides the table
    ''' highlight.
    ''' </summary>
    Sub NumeroObrigatorio()
        txtNumeroFocus.Visibility = Visibility.Visible
        txtMesaFocus.Visibility = Visibility.Hidden

        fFoco = 0
        txtNumero.Focus()
    End Sub

    ''' <summary>
    ''' Makes the table box the keypad target. ClicOK and Enter in the number box call this when a
    ''' table is required.
    ''' </summary>
    Sub MesaObrigatorio()
        txtMesaFocus.Visibility = Visibility.Visible
        txtNumeroFocus.Visibility = Visibility.Hidden

        fFoco = 1
        txtMesa.Focus()
    End Sub

    ''' <summary>
    ''' Clicking the table overlay switches keypad input to the table box.
    ''' </summary>
    Private Sub TxtMesaOutLines_Click(sender As Object, e As RoutedEventArgs)

        MesaObrigatorio()

    End Sub

    ''' <summary>
    ''' Clicking the number overlay switches keypad input to the comanda number box.
    ''' </summary>
    Private Sub TxtNumeroOutLines_Click(sender As Object, e As RoutedEventArgs)

        NumeroObrigatorio()

    End Sub

    ''' <summary>
    ''' Escape closes the window, leaving pbComanda and pbMesa as they were.
    ''' </summary>
    Private Sub ComandaMesa_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        If e.Key = Key.Escape Then
            Close()
        End If

    End Sub

    ''' <summary>
    ''' Digit key-ups from either keyboard row are also sent through AtualizaNumero. That call
    ''' rewrites the active box from its field value, replacing whatever the key inserted.
    ''' </summary>
    Private Sub ComandaMesa_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Select Case e.Key
            Case Key.D0, Key.NumPad0
                AtualizaNumero(0)
            Case Key.D1, Key.NumPad1
                AtualizaNumero(1)
            Case Key.D2, Key.NumPad2
                AtualizaNumero(2)
            Case Key.D3, Key.NumPad3
                AtualizaNumero(3)
            Case Key.D4, Key.NumPad4
                AtualizaNumero(4)
            Case Key.D5, Key.NumPad5
                AtualizaNumero(5)
            Case Key.D6, Key.NumPad6
                AtualizaNumero(6)
            Case Key.D7, Key.NumPad7
                AtualizaNumero(7)
            Case Key.D8, Key.NumPad8
                AtualizaNumero(8)
            Case Key.D9, Key.NumPad9
                AtualizaNumero(9)
        End Select

    End Sub
End Class
