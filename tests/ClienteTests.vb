Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Delivery and pickup: the customer register FrmCliente works on, the check of its CPF/CNPJ and
''' the number a new delivery or pickup comanda gets.
''' </summary>
<TestFixture>
Partial Public Class ClienteTests

    <SetUp>
    Public Sub Preparar()
        ServicoLocal.Limpar("Comanda", "ComandaHistorico", "ComandaTeleEntrega", "ComandaVemBuscar")
    End Sub

    ''' <summary>
    ''' Runs byAcao and answers each message box it shows (OK, or byResposta where it asks Yes or
    ''' No); gives back their texts. A modal box would otherwise wait forever under the tests.
    ''' </summary>
    Friend Shared Function Mensagens(byAcao As Action, Optional byResposta As DialogResult = DialogResult.Yes) As List(Of String)
        ' The list is filled by the timer's Tick handler and returned once byAcao ends; a Windows
        ' Forms Timer ticks only while a message loop runs, such as the one a modal message box
        ' runs while it waits.
        Dim lTextos As New List(Of String)
        ' A 50 ms poll means each box is answered within about a twentieth of a second of showing.
        Dim lTimer As New Timer With {.Interval = 50}
        AddHandler lTimer.Tick,
            Sub()
                ' ToList copies OpenForms before the loop, because answering a box closes it and
                ' changes that collection while it is being walked.
                For Each lCaixa As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
                    ' Forms of any other type, and boxes not visible, are skipped, so the test's
                    ' own forms are never closed.
                    If lCaixa.GetType.Name <> "MessageBoxForm" OrElse Not lCaixa.Visible Then Continue For
                    Dim lTipo As Type = lCaixa.GetType
                    ' The text and buttons come from the box's non-public fields by reflection, so
                    ' this works only while the Windows Forms in use keeps those field names.
                    lTextos.Add(CStr(lTipo.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lCaixa)))
                    Dim lBotoes As MessageBoxButtons = lTipo.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lCaixa)
                    ' Setting DialogResult on a modal form closes it. OK-only boxes get OK and
                    ' Yes/No boxes get byResposta, so by default every question is answered Yes.
                    lCaixa.DialogResult = If(lBotoes = MessageBoxButtons.OK, DialogResult.OK, byResposta)
                Next
            End Sub
        lTimer.Start()
        Try
            byAcao()
        Finally
            ' Dispose in Finally stops the timer even when byAcao throws, so a failed assert
            ' cannot leave it polling into the next test.
            lTimer.Dispose()
        End Try
        Return lTextos
    End Function

    ''' <summary>
    ''' Writes one row of byTabela with only byNumero in byColuna, enough for the number search
    ''' below to see that number as used.
    ''' </summary>
    Private Shared Sub GravaNumero(byTabela As String, byColuna As String, byNumero As Integer)
        Grava(byTabela, False, byColuna, byNumero)
    End Sub

    <Test>
    Public Sub ProximaComandaTeleEntregaPassaDeTodasAsUsadas()
        ' With all four tables emptied by Preparar, the first number is 1.
        Assert.That(BuscaProximaComandaTeleEntrega(), [Is].EqualTo(1))

        GravaNumero("Comanda", "Comanda", 40)
        GravaNumero("ComandaHistorico", "Comanda", 75)
        GravaNumero("ComandaTeleEntrega", "ComandaTeleEntrega", 60)
        GravaNumero("ComandaVemBuscar", "ComandaVemBuscar", 70)
        ' The next number is one past the highest in any of the four tables: max(40, 75, 60, 70)
        ' is 75, from ComandaHistorico, so 76.
        Assert.That(BuscaProximaComandaTeleEntrega(), [Is].EqualTo(76))

        GravaNumero("ComandaVemBuscar", "ComandaVemBuscar", 90)
        ' Raising ComandaVemBuscar to 90 makes it the highest, giving 91. Pickup numbers are
        ' avoided as well as delivery and history ones.
        Assert.That(BuscaProximaComandaTeleEntrega(), [Is].EqualTo(91))
    End Sub

    <Test>
    Public Sub CpfECnpjPelosDigitosVerificadores()
        Dim lValidos As Boolean
        Dim lTextos As List(Of String) = Mensagens(
            Sub()
                ' A first argument of 1 checks a CPF and 0 a CNPJ, with or without punctuation.
                ' The unfilled mask of underscores also passes, and none of these shows a box.
                lValidos = VerificaCGC_CPF(1, "529.982.247-25") AndAlso VerificaCGC_CPF(1, "52998224725") AndAlso
                           VerificaCGC_CPF(0, "11.222.333/0001-81") AndAlso VerificaCGC_CPF(1, "___.___.___-__")
            End Sub)
        Assert.That(lValidos, [Is].True)
        Assert.That(lTextos, [Is].Empty)

        ' Each refused input returns False and shows exactly one box: here only the last check
        ' digit is wrong (25 becomes 24).
        lTextos = Mensagens(Sub() Assert.That(VerificaCGC_CPF(1, "529.982.247-24"), [Is].False))
        Assert.That(lTextos, [Is].EqualTo({"CPF inválido!"}))
        ' A CPF of one repeated digit is refused as well.
        lTextos = Mensagens(Sub() Assert.That(VerificaCGC_CPF(1, "111.111.111-11"), [Is].False))
        Assert.That(lTextos, [Is].EqualTo({"CPF inválido!"}))
        ' A CNPJ whose last check digit is off by one (81 becomes 80) is refused with the CNPJ
        ' message.
        lTextos = Mensagens(Sub() Assert.That(VerificaCGC_CPF(0, "11.222.333/0001-80"), [Is].False))
        Assert.That(lTextos, [Is].EqualTo({"CNPJ inválido!"}))
        ' A CPF's 11 digits are no CNPJ.
        lTextos = Mensagens(Sub() Assert.That(VerificaCGC_CPF(0, "529.982.247-25"), [Is].False))
        Assert.That(lTextos, [Is].EqualTo({"CNPJ inválido!"}))
    End Sub
End Class
