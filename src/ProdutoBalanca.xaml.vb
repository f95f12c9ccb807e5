' A numeric keypad dialog for entering a positive decimal number, with a comma as the decimal
' separator. On-screen buttons go through AtualizaNumero, and physical keys are filtered in
' TxtNumero_PreviewKeyDown. Both paths only change txtNumero, whose TextChanged handler turns
' periods into commas and mirrors the text into txtNumeroOutLine. Enter in the field or the OK
' button runs ClicOK, which validates the text and closes the window only on success. Cancel and
' Escape close the window directly.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Dialog for keying in a value greater than zero. It leaves the result in pbValorProdutoBalanca
''' and sets -1 when Cancel or Escape is pressed.
''' </summary>
Public Class ProdutoBalanca


    ''' <summary>
    ''' Each digit button appends its digit to the end of the text through AtualizaNumero.
    ''' </summary>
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
    ''' This button clears the field: byApagar makes AtualizaNumero ignore the digit argument and
    ''' skip the length limit.
    ''' </summary>
    Private Sub CmdNumX60_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumX60.Click
        AtualizaNumero(0, True)

    End Sub

    ''' <summary>
    ''' The decimal button adds a comma through the byVirgula branch of AtualizaNumero.
    ''' </summary>
    Private Sub CmdNumVirgula_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumVirgula.Click
        AtualizaNumero(0, , True)
    End Sub

    ''' <summary>
    ''' Builds the entry by string concatenation, so "12" followed by digit 3 gives "123". byVirgula
    ''' is checked first, so it wins over byApagar when both are passed.
    ''' </summary>
    Sub AtualizaNumero(byNumero As Double, Optional byApagar As Boolean = False, Optional byVirgula As Boolean = False)

        If byVirgula Then


            ' Only one comma is allowed. An empty field becomes "0," so the value never starts
            ' with a bare comma.
            If InStr(txtNumero.Text, ",") = 0 Then

                If txtNumero.Text = "" Then txtNumero.Text = "0"
                txtNumero.Text = txtNumero.Text & ","
            End If

        Else
            ' Stops appending once the first line reaches MaxLength. Clearing is exempt from the
            ' limit so a full field can still be emptied.
            If txtNumero.GetLineLength(0) >= txtNumero.MaxLength And Not byApagar Then Exit Sub
            If byApagar Then
                txtNumero.Text = ""
            Else
                txtNumero.Text = txtNumero.Text & byNumero
            End If


        End If

    End Sub

    ''' <summary>
    ''' Forwards window focus to the entry box so typed keys reach its handlers.
    ''' </summary>
    Private Sub ProtutoBalanca_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        txtNumero.Focus()
    End Sub


    ''' <summary>
    ''' Skins every button and the background from pbVetImagensTelaPrincipal, indexed by
    ''' ObjBotoesVetImagens members, before giving the entry box focus.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cmdNum0.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum0)
        cmdNum1.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum1)
        cmdNum2.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum2)
        cmdNum3.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum3)
        cmdNum4.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum4)
        cmdNum5.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum5)
        cmdNum6.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum6)
        cmdNum7.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum7)
        cmdNum8.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum8)
        cmdNum9.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNum9)
        cmdNumX60.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalNumX60)
        cmdNumVirgula.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalBtNumVirgula)

        cmdCancelar.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalCancelaPeso)
        cmdOK.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalBtOK)
        Window.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalFundoTela)

        ' txtNumeroOutLine is the styled copy of the entry that TxtNumero_TextChanged keeps in
        ' sync.
        pbFormPrincipal.AplicaEstiloFonteOutlined(txtNumeroOutLine)

        txtNumero.Focus()

    End Sub

   

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ClicOK()
    End Sub

   
    ''' <summary>
    ''' If Enter is released while the entry box still has focus, focus moves to OK. This covers the
    ''' case where KeyDown ignored Enter because the text was empty.
    ''' </summary>
    Private Sub Window_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If txtNumero.IsFocused Then
            If e.Key = Key.Enter Then
                cmdOK.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' -1 marks a cancelled entry, since ClicOK only stores values greater than zero.
    ''' </summary>
    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        pbValorProdutoBalanca = -1
        Close()
    End Sub

    ''' <summary>
    ''' Keeps the caret and view at the end, where AtualizaNumero appends.
    ''' </summary>
    Private Sub TxtNumero_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumero.GotFocus
        txtNumero.ScrollToEnd()
    End Sub

    Private Sub TxtNumero_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.KeyDown
        If e.Key = Key.Enter Then
            If txtNumero.Text <> "" Then
                If IsNumeric(txtNumero.Text) Then
                    txtNumero.Text = Convert.ToDouble(txtNumero.Text).ToString()
                End If
                txtNumeroOutLine.Text = txtNumero.Text
                ClicOK()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Whitelist filter. Any key combination whose modifiers are exactly Shift is swallowed, so
    ''' shifted digit keys cannot type symbols. Every key not listed below, including arrows and
    ''' Tab, is also blocked.
    ''' </summary>
    Private Sub TxtNumero_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.PreviewKeyDown

        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            e.Handled = True
            Exit Sub
        End If

        Dim blOK As Boolean

        Select Case e.Key

            Case Key.NumPad1
                blOK = True
            Case Key.NumPad2
                blOK = True
            Case Key.NumPad3
                blOK = True
            Case Key.NumPad4
                blOK = True
            Case Key.NumPad5
                blOK = True
            Case Key.NumPad6
                blOK = True
            Case Key.NumPad7
                blOK = True
            Case Key.NumPad8
                blOK = True
            Case Key.NumPad9
                blOK = True
            Case Key.NumPad0
                blOK = True

            Case Key.D1
                blOK = True
            Case Key.D2
                blOK = True
            Case Key.D3
                blOK = True
            Case Key.D4
                blOK = True
            Case Key.D5
                blOK = True
            Case Key.D6
                blOK = True
            Case Key.D7
                blOK = True
            Case Key.D8
                blOK = True
            Case Key.D9
                blOK = True
            Case Key.D0
                blOK = True

            Case Key.Delete
                blOK = True
            Case Key.Back
                blOK = True
            Case Key.Enter
                blOK = True

            ' The four separator keys are accepted only while no comma is present. A typed period
            ' is later converted to a comma by TxtNumero_TextChanged.
            Case Key.Decimal
                blOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then blOK = False
            Case Key.OemComma
                blOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then blOK = False
            Case Key.AbntC2
                blOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then blOK = False
            Case Key.OemPeriod
                blOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then blOK = False

        End Select

        ' Moves the caret to the end before the key is applied, so typing and deleting always act
        ' on the tail of the text.
        Dim punto As Integer = txtNumero.Text.Length
        txtNumero.[Select](punto, punto)


        ' Setting Handled stops the TextBox from processing any key left unapproved.
        e.Handled = Not blOK

    End Sub

    ''' <summary>
    ''' Assigning Text here raises TextChanged again. The second pass finds no period, so the
    ''' recursion stops after one step.
    ''' </summary>
    Private Sub TxtNumero_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNumero.TextChanged
        If InStr(txtNumero.Text, ".") <> 0 Then
            txtNumero.Text = Replace(txtNumero.Text, ".", ",")
        End If
        txtNumeroOutLine.Text = txtNumero.Text
    End Sub

    ''' <summary>
    ''' The outline copy is display-only, so focus is bounced back to the real entry box.
    ''' </summary>
    Private Sub TxtNumeroOutLine_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumeroOutLine.GotFocus
        txtNumero.Focus()
    End Sub

    ''' <summary>
    ''' Accepts the text only if IsNumeric passes and CDbl is greater than zero. For example, "0,0"
    ''' is numeric but fails the second check and shows the alert. On any failure blOK stays False,
    ''' so the window stays open with focus back in the entry box.
    ''' </summary>
    Sub ClicOK()

        Dim blOK As Boolean

        If IsNumeric(txtNumero.Text) Then
            If CDbl(txtNumero.Text) > 0 Then
                pbValorProdutoBalanca = CDbl(txtNumero.Text)
                blOK = True
            Else
                If ExibeMensagem("Valor do produto deve ser maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                    txtNumero.Focus()
                    blOK = False
                End If
            End If
        Else
            If ExibeMensagem("Valor do produto deve ser numérico maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                txtNumero.Focus()
                blOK = False
            End If
        End If

        If blOK Then Close()

    End Sub

    ''' <summary>
    ''' Escape cancels from anywhere in the window, just like the Cancel button.
    ''' </summary>
    Private Sub ProdutoBalanca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Escape Then
            pbValorProdutoBalanca = -1
            Close()
        End If

    End Sub
End Class
