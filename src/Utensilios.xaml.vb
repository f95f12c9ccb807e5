' A WPF window where the operator sets how many utensils of each kind go with the current comanda,
' then prints one ticket per production sector. On load it reads the comanda's client name and
' fills the list from a query joining utensils with their sector's printer settings, numbering
' each row so that buttons and text boxes can find their row by index. The up/down buttons and a
' digits-only text box write each quantity both to the backing DataTable and to the list item, at
' the row index stored by the preceding mouse-up handler. OK copies rows with a positive quantity
' into the shared glListUtensilioSetor list, then prints them grouped by sector unless
' glImprimirUtensiliosJuntoItensSetor is set. Cancel sets a shared flag and closes.
Imports CentralCompumate.net
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports TouchTerminalVenda.Classes

Partial Public Class UtensiliosWindow

    ''' <summary>
    ''' Set after this window starts osk.exe; FecharTecladoVirtual reads it to decide whether to
    ''' move focus to OK.
    ''' </summary>
    Private fOSK As Boolean
    Private fUtilizarTecladoVirtual As Boolean
    ''' <summary>
    ''' Its DataTable's default view is the ListBox's ItemsSource, so every quantity change is
    ''' written both to the row and to the view item.
    ''' </summary>
    Private ReadOnly mTblUtensilios As New Recordset
    ''' <summary>
    ''' Row index (RowNumber) of the row last touched; mouse-up handlers set it before the click or
    ''' key-up that uses it.
    ''' </summary>
    Private fPositionUtensilio As Integer
    ''' <summary>
    ''' Set when Space is swallowed in PreviewKeyDown, so the following key-up skips the quantity
    ''' refresh.
    ''' </summary>
    Private fKeySpace As Boolean
    ''' <summary>
    ''' Stays Nothing when the comanda has no client, and VB string comparison treats Nothing as "",
    ''' so the ticket leaves out the client block.
    ''' </summary>
    Private fNomeCliente As String

    Public Sub New()
        InitializeComponent()

        pbFormPrincipal.AplicaEstiloFonteOutlined(lblComandaClienteOutLine)

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        cmdOK.Background = pbVetImagensTelaPrincipal(18)
        cmdCancelar.Background = pbVetImagensTelaPrincipal(19)
        Utensilios.Background = pbVetImagensTelaPrincipal(54)

        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual

        CarregaCliente()

        CarregaOpcoes()

    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click

        ' The shared list is filled first because MontaImpressaoUtensilios reads only
        ' glListUtensilioSetor, not the ListBox.
        VerificaMontaListaUtensiliosImprimir()

        ' With the flag set, the list is left filled and nothing is printed here.
        If Not glImprimirUtensiliosJuntoItensSetor Then MontaImpressaoUtensilios()

        Me.Close()

    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancelar.Click

        glUtensiliosVoltarSemFinalizar = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cleared first so that pressing OK again doesn't duplicate entries; rows with quantity 0 are
    ''' skipped.
    ''' </summary>
    Public Sub VerificaMontaListaUtensiliosImprimir()

        glListUtensilioSetor.Clear()

        For Each byListBoxItem In ListBoxUtensilios.Items
            ' Qtde may hold a string after a text edit, hence the CInt.
            If CInt(byListBoxItem("Qtde")) > 0 Then
                glListUtensilioSetor.Add(New UtensilioSetor() With {
                    .Qtde = byListBoxItem("Qtde"),
                    .Utensilio = byListBoxItem("Utensilio"),
                    .Setor = byListBoxItem("Setor"),
                    .SetorNome = byListBoxItem("SetorNome"),
                    .IP = byListBoxItem("IP"),
                    .Porta = byListBoxItem("Porta"),
                    .MarcaModelo = byListBoxItem("MarcaModelo")
                })
            End If
        Next

    End Sub

    Public Sub MontaImpressaoUtensilios()

        Dim bySetorNome As String = ""
        Dim byUtensilios As String = ""
        Dim PrinterIP = ""
        Dim PrinterPort = ""
        Dim MarcaModelo = ""
        Dim bySetor = 0

        ' Groups the selected utensils by sector code; each group becomes one ticket.
        Dim SetorGroupQuery = From utensilioSetor In glListUtensilioSetor
                              Order By utensilioSetor.Setor
                              Group By Setor = utensilioSetor.Setor Into Setores = Group

        For Each Setores As Object In SetorGroupQuery.OrderBy(Function(grupo) grupo.Setor).Select(Function(grupo) grupo.Setores)

            byUtensilios = ""

            For Each Setor As Object In Setores

                ' The first item has no leading newline. For example, 2 forks and 1 knife give "2
                ' x Fork", a newline, an optional 48-dash line, a newline and then "1 x Knife".
                If byUtensilios = "" Then
                    byUtensilios = Setor.Qtde.ToString + " x " & Setor.Utensilio
                Else
                    If glImprimirPontilhadoEntreItens Then byUtensilios += vbNewLine + StrDup(48, "-")
                    byUtensilios &= vbNewLine + Setor.Qtde.ToString + " x " & Setor.Utensilio
                End If

                ' Printer settings come from the last item of the group; every item shares the
                ' sector and so came from the same joined sector row.
                PrinterIP = Setor.IP
                PrinterPort = Setor.Porta.ToString
                MarcaModelo = Setor.MarcaModelo
                bySetorNome = Setor.SetorNome
                bySetor = Setor.Setor

            Next

            ' The port is passed as text and implicitly converted to the Integer parameter.
            If byUtensilios <> "" Then ImprimirUtensilios(MontaImpressaoUtensilios(byUtensilios, bySetor, bySetorNome), bySetorNome, MarcaModelo, PrinterIP, PrinterPort)

        Next

    End Sub

    ''' <summary>
    ''' Lays out a 48-column ticket: configured blank lines, a rule, the centred sector name in a
    ''' changed font, a header from mesa and comanda, the items, an optional client block, a rule,
    ''' and a footer with the current time and sector.
    ''' </summary>
    Public Function MontaImpressaoUtensilios(byUtensilios As String, bySetor As Integer, bySetorNome As String) As String

        MontaImpressaoUtensilios = ""

        For i As Integer = 1 To glAvancarCabecalhoLinhas
            MontaImpressaoUtensilios += vbNewLine
        Next

        MontaImpressaoUtensilios += StrDup(48, "-") + vbNewLine

        MontaImpressaoUtensilios += MudaFonte_ESC_POS(CentralizarTexto(bySetorNome, 48), True, True) + vbNewLine

        MontaImpressaoUtensilios += MontaCabecalhoImpressaoTCPIP(pbMesa, pbComanda)

        MontaImpressaoUtensilios += byUtensilios + vbNewLine

        If fNomeCliente <> "" Then
            MontaImpressaoUtensilios += StrDup(48, "-") + vbNewLine
            MontaImpressaoUtensilios += Justifica(fNomeCliente, 48) + vbNewLine
        End If

        MontaImpressaoUtensilios += StrDup(48, "-") + vbNewLine

        MontaImpressaoUtensilios += MontaRodapeImpressaoTCPIP(Date.Now, bySetor)

    End Function

    ''' <summary>
    ''' Prints only when glImprimirComandaTCPIP is set. A non-empty return from Imprimir_TCPIP is
    ''' treated as an error and shown with the printer address, model and sector.
    ''' </summary>
    Public Sub ImprimirUtensilios(byUtensilios As String, bySetorNome As String, MarcaModelo As String, PrinterIP As String, Optional PrinterPort As Integer = 9100)

        If glImprimirComandaTCPIP Then

            Dim MsgRetorno = Imprimir_TCPIP(MarcaModelo, PrinterIP, PrinterPort, byUtensilios)

            If MsgRetorno <> "" Then
                ExibeMensagem(MsgRetorno + vbNewLine + "IP: " + PrinterIP + ":" + CStr(PrinterPort) + vbNewLine + "Marca/Modelo: " + MarcaModelo + vbNewLine + "Setor: " + bySetorNome, DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
            End If

        End If

    End Sub

    Public Sub CarregaOpcoes()

        ' Qtde starts at 0 and RowNumber is a placeholder filled below. The image paths for the
        ' down/up buttons are embedded as SQL literals with single quotes doubled.
        glSQL2 = "select 0 as Qtde, 0 as RowNumber, '" + Replace(pbVetImagensTelaPrincipal(63).ImageSource.UriSource.LocalPath, "'", "''") + "' as DOWN, '" + Replace(pbVetImagensTelaPrincipal(64).ImageSource.UriSource.LocalPath, "'", "''") + "' as UP, "

        glSQL2 += "TouchUtensilios.Nome as Utensilio, TouchSetorProducao.Codigo as Setor, TouchSetorProducao.Nome as SetorNome, TouchSetorProducao.IP, TouchSetorProducao.Porta, TouchSetorProducao.MarcaModelo "
        glSQL2 += "From TouchUtensilios "
        ' The inner join drops utensils whose sector has no TouchSetorProducao row.
        glSQL2 += "Inner Join TouchSetorProducao on TouchSetorProducao.Codigo = TouchUtensilios.Setor "

        mTblUtensilios.OpenService(glSQL2, "TouchUtensilios")

        ' Numbers the rows 0 to n-1 in read order, matching the DataTable row index and the list
        ' item index that the handlers use with fPositionUtensilio.
        Dim i As Integer
        While mTblUtensilios.EOF = False
            mTblUtensilios.Fields("RowNumber") = i
            i = i + 1
            mTblUtensilios.MoveNext()
        End While

        ListBoxUtensilios.ItemsSource = mTblUtensilios.DataTable.DefaultView

    End Sub

    Public Sub CarregaCliente()

        Dim byRst As New Recordset

        glSQL1 = "Select "
        glSQL1 += "Isnull(Forcli.Nome, '') as NomeCliente "
        glSQL1 += "from ComandaCadastro "
        glSQL1 += "inner join Forcli on Forcli.Codigo = ComandaCadastro.Cliente "
        ' The comanda number is concatenated straight into the SQL.
        glSQL1 += "where ComandaCadastro.codigo = " + pbComanda.ToString

        byRst.OpenService(glSQL1, "ComandaCadastro")

        Dim byComandaCliente As String = "Comanda: " + pbComanda.ToString

        ' EOF when the inner join finds no client for this comanda; the label then shows only the
        ' comanda number.
        If Not byRst.EOF Then
            lblComandaClienteOutLine.Text = byComandaCliente + " - " + byRst.Fields("NomeCliente")
            fNomeCliente = byRst.Fields("NomeCliente")
        Else
            lblComandaClienteOutLine.Text = byComandaCliente
        End If

    End Sub

#Region "TecladoVirtual"

    ''' <summary>
    ''' Moves the caret to the end and, if the setting is on, starts the system on-screen keyboard.
    ''' If launching fails, execution jumps to the label, which shows the error and skips the focus
    ''' call.
    ''' </summary>
    Public Sub AbrirTecladoVirtual(byTXT As TextBox)

        byTXT.SelectionStart = Len(byTXT.Text)

        If fUtilizarTecladoVirtual Then

            On Error GoTo SemTecladoVirtual

            Process.Start("osk.exe")

            On Error GoTo 0

            fOSK = True

        End If

        byTXT.Focus()

        Exit Sub

SemTecladoVirtual:
        MsgBox("Função AbrirTecladoVirtual" + vbNewLine + "Erro: " + Err.Number.ToString + vbNewLine + Err.Description, vbCritical, "Erro")

    End Sub

    Public Sub FecharTecladoVirtual()

        ' Kills every process named osk, whoever started it; fOSK only controls whether focus
        ' returns to OK.
        Dim OSKKeyboardProcess() As Process = Process.GetProcessesByName("osk")

        On Error GoTo Erro

        For Each byProcess In OSKKeyboardProcess
            byProcess.Kill()
        Next

        On Error GoTo 0

        If fOSK Then
            fOSK = False
            cmdOK.Focus()
        End If

        Exit Sub

Erro:
        MsgBox("Função FecharTecladoVirtual" + vbNewLine + "Erro: " + Err.Number.ToString + vbNewLine + Err.Description, vbCritical, "Erro")

    End Sub

#End Region

#Region "Utensilios"

    Private Sub Utensilios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Escape behaves exactly like Cancel.
        If e.Key = Key.Escape Then CmdCancelar_Click(sender, e)

    End Sub

    Private Sub TxtQtdeUtensilio_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

        AbrirTecladoVirtual(sender)

        ' Records the row so that the later key-up edits the right item.
        fPositionUtensilio = sender.datacontext("RowNumber")

        Dim bytxt As TextBox = sender

        bytxt.SelectAll()

    End Sub

    Private Sub TxtQtdeUtensilio_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)

        ' Rejects any input containing a non-digit. Space doesn't reliably reach TextInput, so
        ' PreviewKeyDown handles it.
        e.Handled = System.Text.RegularExpressions.Regex.IsMatch(e.Text, "[^0-9]+")

    End Sub

    Private Sub TxtQtdeUtensilio_PreviewKeyUp(sender As Object, e As KeyEventArgs)

        If Not fKeySpace Then
            Call AtualizaListBoxQtde(sender)
        End If

        fKeySpace = False

    End Sub

    Public Sub AtualizaListBoxQtde(byObj)

        Dim bytxt As TextBox = byObj

        ' The text is reduced to its digits and turned into an integer through the glCommander
        ' helpers.
        Dim byvalor As Integer = glCommander.ValNull(glCommander.SoNumeros(bytxt.Text, ""), "**")

        mTblUtensilios.DataTable.Rows.Item(fPositionUtensilio)("Qtde") = byvalor.ToString

        ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde") = byvalor.ToString

        fKeySpace = False

        ' Puts the caret after the stored value, for example position 2 for "12".
        bytxt.SelectionStart = Len(ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde"))

    End Sub

    Private Sub TxtQtdeUtensilio_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        'Tecla Space
        If e.Key = Key.Space Then
            e.Handled = True
            fKeySpace = True
        End If

    End Sub

    Private Sub CmdDOWN_Click(sender As Object, e As RoutedEventArgs)

        Dim atQtde As Integer = ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde")

        ' Never goes below zero: 3 becomes 2, and 0 stays 0.
        mTblUtensilios.DataTable.Rows.Item(fPositionUtensilio)("Qtde") = IIf(atQtde > 0, atQtde - 1, atQtde)

        ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde") = IIf(atQtde > 0, atQtde - 1, atQtde)

    End Sub

    Private Sub CmdDOWN_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

        ' PreviewMouseLeftButtonUp runs before the button's Click, so the index is set before
        ' CmdDOWN_Click reads it.
        fPositionUtensilio = sender.datacontext("RowNumber")

    End Sub

    Private Sub CmdUP_Click(sender As Object, e As RoutedEventArgs)

        Dim atQtde As Integer = ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde")

        ' There is no upper limit on the quantity.
        mTblUtensilios.DataTable.Rows.Item(fPositionUtensilio)("Qtde") = atQtde + 1

        ListBoxUtensilios.Items.GetItemAt(fPositionUtensilio)("Qtde") = atQtde + 1

    End Sub

    Private Sub CmdUP_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

        fPositionUtensilio = sender.datacontext("RowNumber")

    End Sub

#End Region

End Class
