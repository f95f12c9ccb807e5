' Collects a weight for one Comanda row, entered through on-screen digit buttons or the keyboard,
' and writes it back as that row's Quantidade. On load the window skins its buttons and shows the
' product name. It shows the unit as grams or KG according to glPesoEmGramas and prefills the
' field from the row's unpaid quantity. Every edit goes into txtNumero, and TextChanged mirrors it
' into txtNumeroOutLine. ClicOK validates the value, runs the update, reloads a
' SecondCounterScreen and closes; callers must set both public fields before the window loads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports CentralCompumate.Net
Imports System.ServiceModel

Public Class ProdutoBalancaBaixa
    ''' <summary>
    ''' Key of the Comanda row. It is concatenated into the Select in Window_Loaded and into the
    ''' Update in ClicOK.
    ''' </summary>
    Public fControleItemPesoBaixa As Double
    ''' <summary>
    ''' Shown as the item caption when the window loads.
    ''' </summary>
    Public fNomeProdutoPesoBaixa As String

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
    ''' This button clears the whole entry rather than deleting one character.
    ''' </summary>
    Private Sub CmdNumX60_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumX60.Click
        AtualizaNumero(0, byApagar:=True)
    End Sub

    Private Sub CmdNumVirgula_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumVirgula.Click
        AtualizaNumero(0, byVirgula:=True)
    End Sub

    ''' <summary>
    ''' Appends a digit, clears the text or adds the decimal comma. A comma is added only once, and
    ''' on an empty field it becomes "0,". Digits stop being appended once the first line reaches
    ''' MaxLength, but clearing is still allowed. Digits are appended as text, so pressing 5 then 0
    ''' gives "50".
    ''' </summary>
    Sub AtualizaNumero(byNumero As Double, Optional byApagar As Boolean = False, Optional byVirgula As Boolean = False)
        If byVirgula = True Then
            If InStr(txtNumero.Text, ",") = 0 Then
                If txtNumero.Text = "" Then txtNumero.Text = "0"
                txtNumero.Text = txtNumero.Text & ","
            End If
        Else
            If txtNumero.GetLineLength(0) >= txtNumero.MaxLength And byApagar = False Then
                Exit Sub
            End If

            If byApagar = True Then
                txtNumero.Text = ""
            Else
                txtNumero.Text = txtNumero.Text & byNumero
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redirects window focus to the entry box so typing lands there.
    ''' </summary>
    Private Sub ProtutoBalanca_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        txtNumero.Focus()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Each background comes from pbVetImagensTelaPrincipal, indexed by an ObjBotoesVetImagens
        ' value.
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
        Me.Background = pbVetImagensTelaPrincipal(ObjBotoesVetImagens.BtPrincipalFundoTela)
        lblItemOutLine.Text = fNomeProdutoPesoBaixa

        ' In grams mode the comma button is hidden, but the keyboard filter below still accepts
        ' comma keys.
        If glPesoEmGramas = True Then
            cmdNumVirgula.Visibility = Visibility.Hidden
            lblPesoUnOutLine.Text = "Gramas"
        Else
            cmdNumVirgula.Visibility = Visibility.Visible
            lblPesoUnOutLine.Text = "KG"
        End If
        'Inclui a Perda no lugar do peso na balanca    
        Dim lsSql As String
        Dim loRs As Recordset
        loRs = New Recordset

        ' Prefills with Quantidade minus QuantidadePaga. In grams mode the difference is tested
        ' against 10 before it is scaled by 1000. For example, 12.5 - 2 = 10.5 becomes 10500,
        ' while 0.4 leaves the field empty. KG mode prefills any difference, including zero or
        ' negative.
        lsSql = "Select * from Comanda where controle = " & fControleItemPesoBaixa
        OpenService(loRs, lsSql, "Comanda", "GERAL", False, True, 0)
        If loRs.EOF = False Then
            If glPesoEmGramas = True Then
                If loRs.Fields("Quantidade") - loRs.Fields("QuantidadePaga") > 10 Then
                    txtNumero.Text = (CDbl(loRs.Fields("Quantidade")) - CDbl(loRs.Fields("QuantidadePaga"))) * 1000
                End If
            Else
                txtNumero.Text = CDbl(loRs.Fields("Quantidade")) - CDbl(loRs.Fields("QuantidadePaga"))
            End If
        End If
        loRs = Nothing
        txtNumero.Focus()
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ClicOK()
    End Sub

    ''' <summary>
    ''' On Enter, KeyDown on txtNumero has already run ClicOK. If the window stays open, this key-up
    ''' moves focus to OK.
    ''' </summary>
    Private Sub Window_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If txtNumero.IsFocused = True Then
            If System.Windows.Input.Key.Enter = e.Key Then
                cmdOK.Focus()
            End If
        End If
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        ' Cancel clears the shared flag glAtualizarPeso, which the OK path leaves unchanged.
        glAtualizarPeso = False
        Close()
    End Sub

    Private Sub TxtNumero_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumero.GotFocus
        txtNumero.ScrollToEnd()
    End Sub

    Private Sub TxtNumero_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            If txtNumero.Text <> "" Then
                ' Round-trips numeric text through Double using the current culture. With a comma
                ' decimal separator, "007,50" becomes "7,5".
                If IsNumeric(txtNumero.Text) Then txtNumero.Text = Convert.ToDouble(txtNumero.Text).ToString()
                txtNumeroOutLine.Text = txtNumero.Text
                ClicOK()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks any key pressed with Shift. Otherwise it accepts only digits, Delete, Back, Enter,
    ''' and decimal keys while no comma exists yet. Period keys are let through because TextChanged
    ''' turns "." into ",". All other keys, such as Tab and the arrows, are swallowed.
    ''' </summary>
    Private Sub TxtNumero_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            e.Handled = True
        Else
            Dim lbValid As Boolean = False
            Select Case e.Key
                Case Key.NumPad0, Key.NumPad1, Key.NumPad2, Key.NumPad3, Key.NumPad4,
                     Key.NumPad5, Key.NumPad6, Key.NumPad7, Key.NumPad8, Key.NumPad9
                    lbValid = True
                Case Key.D0, Key.D1, Key.D2, Key.D3, Key.D4, Key.D5, Key.D6, Key.D7, Key.D8, Key.D9
                    lbValid = True
                Case Key.Delete, Key.Back, Key.Enter : lbValid = True
                ' InStr returns a position, so any nonzero result means a comma already exists and
                ' the key is rejected.
                Case Key.Decimal : lbValid = True : If InStr(txtNumero.Text, ",") Then lbValid = False
                Case Key.OemComma : lbValid = True : If InStr(txtNumero.Text, ",") Then lbValid = False
                Case Key.AbntC2 : lbValid = True : If InStr(txtNumero.Text, ",") Then lbValid = False 'aceitar "." do teclado numerico
                Case Key.OemPeriod : lbValid = True : If InStr(txtNumero.Text, ",") Then lbValid = False 'aceitar "." do teclado numerico
            End Select

            'Joga o cursor p/ ultima posicao
            Dim lnPos As Integer = txtNumero.Text.Length
            ' Forces the caret to the end, so a typed character always appends rather than
            ' inserting mid-text.
            txtNumero.Select(lnPos, lnPos)

            e.Handled = Not lbValid
        End If
    End Sub

    Private Sub TxtNumero_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNumero.TextChanged
        ' Assigning Text raises TextChanged again. That second pass finds no period and only
        ' refreshes the mirror.
        If InStr(txtNumero.Text, ".") Then
            txtNumero.Text = Replace(txtNumero.Text, ".", ",")
        End If
        txtNumeroOutLine.Text = txtNumero.Text
    End Sub

    ''' <summary>
    ''' The outline box only displays the value, so focus is sent back to txtNumero.
    ''' </summary>
    Private Sub TxtNumeroOutLine_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumeroOutLine.GotFocus
        txtNumero.Focus()
    End Sub

    ''' <summary>
    ''' Validates the entry, saves it and closes only on success. lbSaiuDaTela starts False, so
    ''' invalid input keeps the window open whatever the dialog returns.
    ''' </summary>
    Sub ClicOK()

        Dim loRs As Recordset
        Dim lbSaiuDaTela As Boolean

        loRs = New Recordset

        If IsNumeric(txtNumero.Text) Then
            ' Compares the text with 0 through VB's late conversion, so "0" and "0,0" are both
            ' rejected.
            If txtNumero.Text > 0 Then
                loRs.Clear()
                ' Grams are stored as kilograms, so 1500 is saved as 1.5.
                If glPesoEmGramas = True Then
                    loRs.Add("Quantidade", CDbl(txtNumero.Text) / 1000, 0)
                Else
                    loRs.Add("Quantidade", CDbl(txtNumero.Text), 0)
                End If

                ' The recordset is passed to glCommander.AtribuirDataOperador before its update
                ' text is built.
                glCommander.AtribuirDataOperador(loRs)

                ' The text from loRs.Update(False) is placed between the table name and the Where
                ' clause keyed by fControleItemPesoBaixa.
                Service.ExecuteService("Update Comanda " & loRs.Update(False) & " Where Controle = " & fControleItemPesoBaixa, "GERAL", Guid.NewGuid(), False, True)

                ' A fresh SecondCounterScreen instance is created, and CarregaItensBalcao2 is
                ' called on it before the window closes.
                Dim sPed As New SecondCounterScreen

                sPed.CarregaItensBalcao2()
                lbSaiuDaTela = True
            Else
                If ExibeMensagem("Peso do produto deve ser maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) = True Then
                    txtNumero.Focus()
                    lbSaiuDaTela = False
                End If
            End If
        Else
            If ExibeMensagem("Peso do produto deve ser numérico maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) = True Then
                txtNumero.Focus()
                lbSaiuDaTela = False
            End If
        End If

        If lbSaiuDaTela = True Then
            Close()
        End If
    End Sub

    Private Sub ProdutoBalancaBaixa_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Escape closes the window without touching glAtualizarPeso, unlike the Cancel button.
        If e.Key = Key.Escape Then Me.Close()
    End Sub

End Class
