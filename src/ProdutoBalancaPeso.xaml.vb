' Lets the user enter the weight of a product sold by weight and records it as a line on the
' current order. Digits come from on-screen buttons through AtualizaNumero or from the keyboard,
' which TxtNumero_PreviewKeyDown filters. TxtNumero_TextChanged turns "." into "," and mirrors the
' text into txtNumeroOutLine. ClicOK runs from the OK button or Enter. It validates the value,
' converts grams to kilograms when glPesoEmGramas is set, optionally checks daily stock, inserts a
' row into Comanda and closes. fNomeProdutoPeso, fItemPeso and fExPrecoVenda should be set before
' the window is shown, because Window_Loaded and ClicOK read them.
Imports System.Windows
Imports System.Windows.Input
Imports CentralCompumate.Net
Imports TouchTerminalVenda.CustomXaml
Imports System.Windows.Controls

Public Class ProdutoBalancaPeso

    ''' <summary>
    ''' Product identifier, written to the "Produto" column and passed to the stock query.
    ''' </summary>
    Public fItemPeso As Double
    ''' <summary>
    ''' Shown in lblItemOutLine when the window loads.
    ''' </summary>
    Public fNomeProdutoPeso As String
    ''' <summary>
    ''' Written to the "ValorUnitario" column of the inserted row.
    ''' </summary>
    Public fExPrecoVenda As Double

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
    ''' Passes byApagar = True, so this button clears the whole entry instead of appending a digit.
    ''' </summary>
    Private Sub CmdNumX60_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumX60.Click
        AtualizaNumero(0, True)
    End Sub
    ''' <summary>
    ''' Passes byVirgula = True; the digit argument is ignored on that path.
    ''' </summary>
    Private Sub CmdNumVirgula_Click(sender As Object, e As RoutedEventArgs) Handles cmdNumVirgula.Click
        AtualizaNumero(0, , True)
    End Sub
    ''' <summary>
    ''' Has three modes. The comma mode appends "," only if none is present, turning an empty box
    ''' into "0,". The clear mode empties the text. Otherwise the digit is appended as text, so "12"
    ''' followed by 5 gives "125".
    ''' </summary>
    Sub AtualizaNumero(ByVal byNumero As Double, Optional ByVal byApagar As Boolean = False, Optional ByVal byVirgula As Boolean = False)
        If byVirgula Then
            If InStr(txtNumero.Text, ",") = 0 Then
                If txtNumero.Text = "" Then txtNumero.Text = "0"
                txtNumero.Text = txtNumero.Text & ","
            End If
        Else
            ' The MaxLength limit applies only to appended digits. Clearing is always allowed, and
            ' the comma branch above does not check the limit.
            If txtNumero.GetLineLength(0) >= txtNumero.MaxLength And Not byApagar Then Exit Sub
            If byApagar Then
                txtNumero.Text = ""
            Else
                txtNumero.Text &= byNumero
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redirects focus to the entry box, so typed keys pass through its key filter.
    ''' </summary>
    Private Sub ProtutoBalanca_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        txtNumero.Focus()
    End Sub
    ''' <summary>
    ''' Skins every button from pbVetImagensTelaPrincipal by index, then shows the product name and
    ''' the unit.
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
        Window.Background = pbVetImagensTelaPrincipal(56)

        lblItemOutLine.Text = fNomeProdutoPeso
        ' The same flag makes ClicOK divide the entry by 1000. Only the on-screen comma button is
        ' hidden in grams mode; the keyboard filter still accepts separators.
        If glPesoEmGramas Then
            cmdNumVirgula.Visibility = Visibility.Hidden
            lblPesoUnOutLine.Text = "Gramas"
        Else
            cmdNumVirgula.Visibility = Visibility.Visible
            lblPesoUnOutLine.Text = "KG"
        End If
        txtNumero.Focus()
    End Sub
    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        ClicOK()
    End Sub
    ''' <summary>
    ''' Runs after TxtNumero_KeyDown has already handled Enter and called ClicOK. On release, focus
    ''' moves to the OK button.
    ''' </summary>
    Private Sub Window_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If txtNumero.IsFocused Then
            If e.Key = Key.Enter Then
                cmdOK.Focus()
            End If
        End If
    End Sub
    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub
    Private Sub TxtNumero_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumero.GotFocus
        txtNumero.ScrollToEnd()
    End Sub
    ''' <summary>
    ''' An empty entry ignores Enter, so no validation message appears for a blank box.
    ''' </summary>
    Private Sub TxtNumero_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.KeyDown
        If e.Key = Key.Enter Then
            If Not (txtNumero.Text = "") Then
                ' Round-tripping through Double normalises the text, so "007" becomes "7".
                ' Non-numeric text, such as a lone ",", is left for ClicOK to refuse.
                If IsNumeric(txtNumero.Text) Then
                    txtNumero.Text = Convert.ToDouble(txtNumero.Text).ToString
                End If
                txtNumeroOutLine.Text = txtNumero.Text
                ClicOK()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A key pressed with Shift as the only modifier is swallowed. This keeps shifted digit-row
    ''' symbols out, though Shift combined with another modifier passes this test.
    ''' </summary>
    Private Sub TxtNumero_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtNumero.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            e.Handled = True
            Exit Sub
        End If

        Dim keyOK As Boolean = False

        ' Whitelist of accepted keys: both digit rows, Delete, Back and Enter. The four separator
        ' keys are accepted only while the text has no ",". TextChanged turns "." into ",", so
        ' after "1." becomes "1," a second separator is refused.
        Select Case e.Key
            Case Key.NumPad1
                keyOK = True
            Case Key.NumPad2
                keyOK = True
            Case Key.NumPad3
                keyOK = True
            Case Key.NumPad4
                keyOK = True
            Case Key.NumPad5
                keyOK = True
            Case Key.NumPad6
                keyOK = True
            Case Key.NumPad7
                keyOK = True
            Case Key.NumPad8
                keyOK = True
            Case Key.NumPad9
                keyOK = True
            Case Key.NumPad0
                keyOK = True
            Case Key.D1
                keyOK = True
            Case Key.D2
                keyOK = True
            Case Key.D3
                keyOK = True
            Case Key.D4
                keyOK = True
            Case Key.D5
                keyOK = True
            Case Key.D6
                keyOK = True
            Case Key.D7
                keyOK = True
            Case Key.D8
                keyOK = True
            Case Key.D9
                keyOK = True
            Case Key.D0
                keyOK = True

            Case Key.Delete
                keyOK = True
            Case Key.Back
                keyOK = True
            Case Key.Enter
                keyOK = True
            'numpad .
            Case Key.Decimal
                keyOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then
                    keyOK = False
                End If
            Case Key.OemComma
                keyOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then
                    keyOK = False
                End If
            Case Key.AbntC2
                keyOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then
                    keyOK = False
                End If
            Case Key.OemPeriod
                keyOK = True
                If InStr(txtNumero.Text, ",") <> 0 Then
                    keyOK = False
                End If
        End Select

        ' move cursor to end of string
        Dim nEnd As Integer = txtNumero.Text.Length
        ' Because the caret is forced to the end before every key, entry and Back always act on
        ' the tail of the text.
        txtNumero.Select(nEnd, nEnd)

        ' Any key not listed, such as letters, Tab or arrows, is marked handled and never reaches
        ' the box.
        e.Handled = Not keyOK

    End Sub
    ''' <summary>
    ''' InStr returns a position that is used as a truth value, so any nonzero position counts as
    ''' found. Setting Text raises this event again; the second pass finds no "." and only mirrors.
    ''' For example, "2.5" becomes "2,5".
    ''' </summary>
    Private Sub TxtNumero_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNumero.TextChanged
        If InStr(txtNumero.Text, ".") Then
            txtNumero.Text = Replace(txtNumero.Text, ".", ",")
        End If

        txtNumeroOutLine.Text = txtNumero.Text
    End Sub
    ''' <summary>
    ''' The mirror box hands focus back, so only txtNumero is ever edited.
    ''' </summary>
    Private Sub TxtNumeroOutLine_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNumeroOutLine.GotFocus
        txtNumero.Focus()
    End Sub
    ''' <summary>
    ''' AdicionouProdutoPeso starts False and becomes True only after the insert. Every refusal
    ''' therefore leaves the window open for a new entry.
    ''' </summary>
    Sub ClicOK()
        Dim fieldsProdutoPeso As New Recordset
        Dim AdicionouProdutoPeso As Boolean
        Dim _QuantidadeDigitada As Double

        If IsNumeric(txtNumero.Text) Then
            ' The string is converted implicitly for the comparison, so "0" and "0,0" both reach
            ' the "greater than 0" message.
            If (txtNumero.Text) > 0 Then
                fieldsProdutoPeso.Clear()
                ' Grams are stored as kilograms: an entry of 250 gives a Quantidade of 0.25.
                If glPesoEmGramas Then
                    _QuantidadeDigitada = (txtNumero.Text) / 1000
                    fieldsProdutoPeso.Add("Quantidade", _QuantidadeDigitada, Recordset.TP.TPValue)
                Else
                    _QuantidadeDigitada = (txtNumero.Text)
                    fieldsProdutoPeso.Add("Quantidade", _QuantidadeDigitada, Recordset.TP.TPValue)
                End If
                fieldsProdutoPeso.Add("Comanda", pbComanda, Recordset.TP.TPValue)
                fieldsProdutoPeso.Add("Mesa", pbMesa, Recordset.TP.TPValue)
                fieldsProdutoPeso.Add("Produto", fItemPeso, Recordset.TP.TPValue)
                fieldsProdutoPeso.Add("ValorUnitario", fExPrecoVenda, Recordset.TP.TPValue)
                ' Passed as a function rather than a value, so the database evaluates GETDATE()
                ' for the timestamp.
                fieldsProdutoPeso.Add("Data", "GETDATE()", Recordset.TP.TPFunction)
                fieldsProdutoPeso.Add("Vendedor", glVendedor, Recordset.TP.TPValue)
                ' The TeleEntrega column is added only for a delivery order; otherwise it is left
                ' out of the insert.
                If pbComandaTeleEntrega > 0 Then fieldsProdutoPeso.Add("TeleEntrega", 1, Recordset.TP.TPValue)
                glCommander.AtribuirDataOperador(fieldsProdutoPeso)
                ' The stock check runs only when this flag is set. An empty result, or a
                ' Disponivel of -9999, skips every check below.
                If glMostrarEstoqueDiario Then
                    Dim rsQtdeItemPed As New Recordset
                    glSQL2 = RetornaSqlQtdeItensDisponiveisParaDataEntrega(fItemPeso)
                    rsQtdeItemPed.OpenService(glSQL2, "Comanda", "GERAL", False, True, 0)
                    Select Case rsQtdeItemPed.EOF
                        Case False
                            Select Case rsQtdeItemPed.Fields("Disponivel")
                                Case Is <> -9999
                                    ' With zero stock, or a quantity larger than the stock, the
                                    ' method exits before inserting. A remainder above 1 passes
                                    ' silently. A remainder from 0 to 1 shows a warning but still
                                    ' inserts: with Disponivel 2 and a quantity of 1.5, the
                                    ' warning shows 0.5.
                                    If rsQtdeItemPed.Fields("Disponivel") = 0 Then
                                        ExibeMensagem("Estoque Insuficiente!" & vbNewLine, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                                        Exit Sub
                                    ElseIf rsQtdeItemPed.Fields("Disponivel") - _QuantidadeDigitada < 0 Then
                                        ExibeMensagem("Estoque Insuficiente!" & vbNewLine & "Estoque atual: " & rsQtdeItemPed.Fields("Disponivel"), DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                                        Exit Sub
                                    ElseIf rsQtdeItemPed.Fields("Disponivel") - _QuantidadeDigitada > 1 Then
                                    Else
                                        ExibeMensagem("Atenção! Estoque disponível: " & rsQtdeItemPed.Fields("Disponivel") - _QuantidadeDigitada, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                                    End If
                            End Select
                    End Select
                End If
                ' The field list collected above becomes the column and value part of the INSERT.
                ' Each call passes a fresh Guid.
                Service.ExecuteServiceID(String.Format("INSERT INTO Comanda {0}", fieldsProdutoPeso.Insert(False)), "GERAL", System.Guid.NewGuid, False, True)
                AdicionouProdutoPeso = True
            Else
                ' Focus returns to the entry only when ExibeMensagem returns True.
                If ExibeMensagem("Peso do produto deve ser maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                    txtNumero.Focus()
                    AdicionouProdutoPeso = False
                End If
            End If
        Else
            If ExibeMensagem("Peso do produto deve ser numérico maior que 0 (zero)!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                txtNumero.Focus()
                AdicionouProdutoPeso = False
            End If
        End If
        ' The window closes only after a successful insert.
        If AdicionouProdutoPeso Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Escape closes the window from any control without saving, like the Cancel button.
    ''' </summary>
    Private Sub ProdutoBalancaPeso_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

End Class
