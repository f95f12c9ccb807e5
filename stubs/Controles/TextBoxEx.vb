' Stand-in for TextBoxEx.TextBoxEx, a third-party Windows Forms text box that cannot be had here.
' A System.Windows.Forms.TextBox with what the program's forms rely on: the focus, normal and
' required background colours, Enter (and Up) moving the focus when SimularEnter is set, a numbers-
' only mode, a fill-in mask such as "__:__", the default value, the required and minimum-length
' check (Verifica) and the look-up of the typed code (ProcuraCadastro) through the program's own
' OpenService (module MyExtensions), found at run time.
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports CentralCompumate.Net

Namespace TextBoxEx

    Public Class TextBoxEx
        Inherits TextBox

        Public Enum TipoCampoConstants
            Nenhum = 0
            tcNumber = 1
            tbxInteiro = 2
        End Enum

        ''' <summary>In a mask, each of these is a place to fill; every other character is fixed.</summary>
        Private Const LUGAR_MASCARA As Char = "_"c

        ''' <summary>Runs a SELECT for ProcuraCadastro on database byBase through the program's OpenService.</summary>
        Private Shared Function Consulta(bySql As String, byBase As String) As Recordset
            Dim lTipo As Type = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType("TouchTerminalVenda.MyExtensions")).FirstOrDefault(Function(t) t IsNot Nothing)
            If lTipo Is Nothing Then Throw New InvalidOperationException("OpenService do programa não foi encontrado: não há como procurar o cadastro.")
            Dim lTabela As New Recordset
            lTipo.GetMethod("OpenService").Invoke(Nothing, New Object() {lTabela, bySql, "", byBase, False, True, 0})
            Return lTabela
        End Function

        Private fBackColorFocus As Color = Color.Empty
        Private fBackColorNormal As Color = SystemColors.Window
        Private fBackColorObrigatorio As Color = Color.Empty
        Private fObrigatorio As Boolean
        Private fMascara As String = ""
        Private fFocado As Boolean

#Region "Plain properties"

        Public Property Aver As String = ""
        Public Property Base As String
        Public Property CampoTela As String = ""
        ''' <summary>Decimal places a tcNumber box accepts; 0 means whole numbers only.</summary>
        Public Property CasasDecimais As Byte
        ''' <summary>Column of the found row shown in txtNome; empty means "Nome".</summary>
        Public Property DBCampo As String = ""
        ''' <summary>True when the last ProcuraCadastro found a row.</summary>
        Public Property Existe As Boolean
        ''' <summary>Name of the search list for this box (read by the program's search screen).</summary>
        Public Property ListaPesquisa As String = ""
        ''' <summary>Shortest text Verifica accepts; 0 means no minimum.</summary>
        Public Property MinLength As Integer
        Public Property PermiteNegativo As Boolean
        ''' <summary>Enter moves the focus to the next control, Up to the previous one.</summary>
        Public Property SimularEnter As Boolean
        ''' <summary>SELECT run by ProcuraCadastro; each ? is replaced by the box's value.</summary>
        Public Property Sql As String = ""
        ''' <summary>The rows the last ProcuraCadastro found (callers read Tabela("Campo")).</summary>
        Public Property Tabela As Recordset
        Public Property TipoCampo As TipoCampoConstants
        ''' <summary>The control that shows the found row's name.</summary>
        Public Property txtNome As Control
        ''' <summary>Text that SetaPadrao puts in the box.</summary>
        Public Property ValorPadrao As String = ""
        Public Property Value As String = ""

#End Region

#Region "Colours"

        Public Property BackColorFocus As Color
            Get
                Return fBackColorFocus
            End Get
            Set(value As Color)
                fBackColorFocus = value
                AtualizaCor()
            End Set
        End Property

        Public Property BackColorNormal As Color
            Get
                Return fBackColorNormal
            End Get
            Set(value As Color)
                fBackColorNormal = value
                AtualizaCor()
            End Set
        End Property

        Public Property BackColorObrigatorio As Color
            Get
                Return fBackColorObrigatorio
            End Get
            Set(value As Color)
                fBackColorObrigatorio = value
                AtualizaCor()
            End Set
        End Property

        ''' <summary>A required box must not be left empty (see Verifica); it shows BackColorObrigatorio while empty.</summary>
        Public Property Obrigatorio As Boolean
            Get
                Return fObrigatorio
            End Get
            Set(value As Boolean)
                fObrigatorio = value
                AtualizaCor()
            End Set
        End Property

        ''' <summary>Focus colour while focused; otherwise the required colour while required and empty; otherwise the normal one.</summary>
        Private Sub AtualizaCor()
            Dim lCor As Color = Color.Empty
            If fFocado Then
                lCor = fBackColorFocus
            ElseIf fObrigatorio AndAlso Vazio() Then
                lCor = fBackColorObrigatorio
            End If
            If lCor.IsEmpty Then lCor = fBackColorNormal
            If Not lCor.IsEmpty AndAlso BackColor <> lCor Then BackColor = lCor
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            fFocado = True
            AtualizaCor()
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>Leaving a box with an Sql and a Base looks its value up, before the form's LostFocus handler reads Existe.</summary>
        Protected Overrides Sub OnLostFocus(e As EventArgs)
            fFocado = False
            AtualizaCor()
            If Not String.IsNullOrEmpty(Sql) AndAlso Not String.IsNullOrEmpty(Base) Then ProcuraCadastro()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If Not fFocado Then AtualizaCor()
            MyBase.OnTextChanged(e)
        End Sub

#End Region

#Region "Mask"

        ''' <summary>
        ''' Fill-in mask: each "_" is a place for one typed character, every other character is
        ''' fixed (e.g. "__:__", "_____-___"). An untouched box holds the mask itself, so callers
        ''' compare Text with Mascara to see whether anything was typed.
        ''' </summary>
        Public Property Mascara As String
            Get
                Return fMascara
            End Get
            Set(value As String)
                fMascara = If(value, "")
            End Set
        End Property

        Private ReadOnly Property TemMascara As Boolean
            Get
                Return Not String.IsNullOrEmpty(fMascara)
            End Get
        End Property

        ''' <summary>Gives the text the mask's length and fixed characters, keeping what fits.</summary>
        Private Function AjustaAMascara(byTexto As String) As Char()
            Dim lTexto As Char() = fMascara.ToCharArray()
            If byTexto IsNot Nothing Then
                For i As Integer = 0 To Math.Min(byTexto.Length, lTexto.Length) - 1
                    If fMascara(i) = LUGAR_MASCARA Then lTexto(i) = byTexto(i)
                Next
            End If
            Return lTexto
        End Function

        Private Function ProximoLugar(byInicio As Integer) As Integer
            For i As Integer = Math.Max(byInicio, 0) To fMascara.Length - 1
                If fMascara(i) = LUGAR_MASCARA Then Return i
            Next
            Return -1
        End Function

        Private Function LugarAnterior(byInicio As Integer) As Integer
            For i As Integer = Math.Min(byInicio, fMascara.Length) - 1 To 0 Step -1
                If fMascara(i) = LUGAR_MASCARA Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Puts the mask's "_" back in the selected places.</summary>
        Private Sub LimpaSelecaoMascara(byTexto As Char())
            For i As Integer = SelectionStart To Math.Min(SelectionStart + SelectionLength, byTexto.Length) - 1
                If fMascara(i) = LUGAR_MASCARA Then byTexto(i) = LUGAR_MASCARA
            Next
        End Sub

        Private Sub DigitaNaMascara(e As KeyPressEventArgs)
            e.Handled = True
            If Me.ReadOnly Then Return
            Dim lTexto As Char() = AjustaAMascara(Text)
            Dim lInicio As Integer = SelectionStart

            If e.KeyChar = ChrW(Keys.Back) Then
                Dim lLugar As Integer
                If SelectionLength > 0 Then
                    LimpaSelecaoMascara(lTexto)
                    lLugar = lInicio
                Else
                    lLugar = LugarAnterior(lInicio)
                    If lLugar < 0 Then Return
                    lTexto(lLugar) = LUGAR_MASCARA
                End If
                Text = New String(lTexto)
                SelectionStart = lLugar
                SelectionLength = 0
                Return
            End If

            If Char.IsControl(e.KeyChar) Then
                e.Handled = False
                Return
            End If
            If EhNumerico() AndAlso Not Char.IsDigit(e.KeyChar) Then Return

            If SelectionLength > 0 Then LimpaSelecaoMascara(lTexto)
            Dim lPosicao As Integer = ProximoLugar(lInicio)
            If lPosicao < 0 Then Return
            lTexto(lPosicao) = e.KeyChar
            Text = New String(lTexto)
            Dim lSeguinte As Integer = ProximoLugar(lPosicao + 1)
            SelectionStart = If(lSeguinte < 0, lPosicao + 1, lSeguinte)
            SelectionLength = 0
        End Sub

        ''' <summary>Delete empties the place at the caret (or the selected places).</summary>
        Private Sub ApagaNaMascara()
            If Me.ReadOnly Then Return
            Dim lTexto As Char() = AjustaAMascara(Text)
            Dim lInicio As Integer = SelectionStart
            If SelectionLength > 0 Then
                LimpaSelecaoMascara(lTexto)
            Else
                Dim lLugar As Integer = ProximoLugar(lInicio)
                If lLugar < 0 Then Return
                lTexto(lLugar) = LUGAR_MASCARA
            End If
            Text = New String(lTexto)
            SelectionStart = lInicio
            SelectionLength = 0
        End Sub

#End Region

#Region "Keys"

        Private Function EhNumerico() As Boolean
            Return TipoCampo = TipoCampoConstants.tcNumber OrElse TipoCampo = TipoCampoConstants.tbxInteiro
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return

            ' A KeyDown handler of the form's that already moved the focus wins.
            If SimularEnter AndAlso Focused AndAlso Not e.Control AndAlso Not e.Alt AndAlso
               Not (Multiline AndAlso AcceptsReturn) AndAlso
               (e.KeyCode = Keys.Enter OrElse (e.KeyCode = Keys.Up AndAlso Not Multiline)) Then
                Dim lAvancar As Boolean = (e.KeyCode = Keys.Enter)
                e.Handled = True
                e.SuppressKeyPress = True
                Dim lRecipiente As Control = If(FindForm(), Parent)
                If lRecipiente IsNot Nothing Then lRecipiente.SelectNextControl(Me, lAvancar, True, True, True)
                Return
            End If

            If TemMascara AndAlso e.KeyCode = Keys.Delete Then
                e.Handled = True
                e.SuppressKeyPress = True
                ApagaNaMascara()
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled Then Return

            If TemMascara Then
                DigitaNaMascara(e)
                Return
            End If

            If Not EhNumerico() OrElse Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return

            Dim lSeparador As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim lRestante As String = Text.Remove(SelectionStart, SelectionLength)

            If (e.KeyChar = "."c OrElse e.KeyChar = ","c) AndAlso TipoCampo = TipoCampoConstants.tcNumber AndAlso
               CasasDecimais > 0 AndAlso Not lRestante.Contains(lSeparador) AndAlso lSeparador.Length = 1 Then
                e.KeyChar = lSeparador(0)
                Return
            End If

            If e.KeyChar = "-"c AndAlso PermiteNegativo AndAlso SelectionStart = 0 AndAlso Not lRestante.Contains("-") Then
                Return
            End If

            e.Handled = True
        End Sub

#End Region

#Region "Methods"

        ''' <summary>True when nothing was typed: blank, or the untouched mask.</summary>
        Private Function Vazio() As Boolean
            If TemMascara AndAlso Text = fMascara Then Return True
            Return Text.Trim().Length = 0
        End Function

        ''' <summary>Puts the default value in the box (the mask when there is none) and forgets the last look-up.</summary>
        Public Sub SetaPadrao()
            If Not String.IsNullOrEmpty(ValorPadrao) Then
                Text = ValorPadrao
            Else
                Text = fMascara
            End If
            Existe = False
            Tabela = Nothing
        End Sub

        Public Sub SelecionaTexto()
            SelectAll()
        End Sub

        ''' <summary>
        ''' False, with the focus back in the box, when the box is required and empty, or when its
        ''' text is shorter than MinLength.
        ''' </summary>
        Public ReadOnly Property Verifica As Boolean
            Get
                Dim lVazio As Boolean = Vazio()
                Dim lTamanho As Integer = If(TemMascara, Text.Replace(LUGAR_MASCARA, "").Trim().Length, Text.Trim().Length)
                If (fObrigatorio AndAlso lVazio) OrElse (MinLength > 0 AndAlso Not lVazio AndAlso lTamanho < MinLength) Then
                    If CanFocus Then Focus()
                    Return False
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Looks up the typed value: runs Sql with each ? replaced by the value (a number when the
        ''' box is numeric, otherwise quoted text) on database Base through Consulta. Keeps the rows
        ''' in Tabela, sets Existe, and shows the row's DBCampo column ("Nome" when DBCampo is
        ''' empty) in txtNome, or clears txtNome when nothing is found.
        ''' </summary>
        Public Sub ProcuraCadastro()
            Existe = False
            Tabela = New Recordset

            Dim lValor As String = Nothing
            If Not String.IsNullOrEmpty(Sql) AndAlso Not Vazio() Then lValor = ValorSql()

            If lValor IsNot Nothing Then
                Tabela = Consulta(Sql.Replace("?", lValor), Base)
                Existe = Not Tabela.EOF
            End If

            If txtNome IsNot Nothing Then
                Dim lNome As String = ""
                If Existe Then
                    Dim lCampo As String = If(String.IsNullOrEmpty(DBCampo), "Nome", DBCampo)
                    If Tabela.DataTable.Columns.Contains(lCampo) Then
                        Dim lDado As Object = Tabela(lCampo)
                        If lDado IsNot Nothing AndAlso Not IsDBNull(lDado) Then lNome = Convert.ToString(lDado, CultureInfo.CurrentCulture)
                    End If
                End If
                txtNome.Text = lNome
            End If
        End Sub

        ''' <summary>The value as SQL text, or Nothing when a numeric box holds no number.</summary>
        Private Function ValorSql() As String
            Dim lTexto As String = Text.Trim()
            If EhNumerico() Then
                Dim lNumero As Decimal
                If Not Decimal.TryParse(lTexto, NumberStyles.Number, CultureInfo.CurrentCulture, lNumero) Then Return Nothing
                Return lNumero.ToString(CultureInfo.InvariantCulture)
            End If
            Return "'" & lTexto.Replace("'", "''") & "'"
        End Function

#End Region

    End Class

End Namespace
