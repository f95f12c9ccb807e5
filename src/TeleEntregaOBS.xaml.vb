Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.IO.Ports
Imports System.Collections
Imports CentralCompumate.Net
Imports System.Threading.Thread
Imports System.Text.RegularExpressions
Imports System.ServiceModel
Imports System.Diagnostics
''' <summary>
''' Edits the delivery or pickup details of one order (comanda) in a touch window: the observation,
''' the advance payment and, for delivery orders, the lists of delivery, extra and payment options.
''' The table used depends on the globals pbComandaTeleEntrega and pbComandaVemBuscar. On load the
''' terminal and payment-condition combos are filled first; CarregaObservacao then fills the text
''' fields and selects saved values, and CarregaOpcoes ticks saved options. On OK,
''' VerificaAdiantamento validates, the RetornaOpcao functions turn ticked rows into comma lists,
''' and GravaOpcoes writes the row, records an advance receivable title when needed and clears the
''' order globals. Focus handlers open and close the on-screen keyboard program around each text
''' field.
''' </summary>
Public Class DeliveryOrderWindow
    ''' <summary>
    ''' True once this window has launched the on-screen keyboard; FecharTecladoVirtual uses it to
    ''' decide whether to move focus to the OK button.
    ''' </summary>
    Dim fOSK As Boolean
    Dim fUtilizarTecladoVirtual As Boolean
    ''' <summary>
    ''' Backing table for ListBoxAdicionais, kept as a field so the quantity handlers can write into
    ''' its rows by RowNumber after CarregaOpcoes binds it.
    ''' </summary>
    Dim mTblAdicionais As New Recordset
    ''' <summary>
    ''' Row index into mTblAdicionais of the quantity box being edited, taken from the row's
    ''' RowNumber on focus or click and used by AtualizaListBoxQtde.
    ''' </summary>
    Dim fPositionAdicional As Integer
    ''' <summary>
    ''' Set when a space key is swallowed in a quantity box so that the following key-up does not
    ''' rewrite the quantity.
    ''' </summary>
    Dim fKeySpace As Boolean
    ''' <summary>
    ''' Quantity text box that last got focus; AbrirTecladoVirtual places the caret and focus on it.
    ''' </summary>
    Dim fTxt As New TextBox
    ''' <summary>
    ''' Items behind cmbCondicaoPGTO; entry 0 is a blank placeholder, so SelectedIndex 0 means no
    ''' condition chosen.
    ''' </summary>
    Dim fComboCondPGTO As New ArrayList
    ''' <summary>
    ''' Pairs a display text with a numeric code so combo boxes can show Description and report
    ''' Value through DisplayMemberPath and SelectedValuePath.
    ''' </summary>
    Public Class DescricaoValor
        Private StringDesc As String
        Private ValueID As Double

        Public Sub New(ByVal desc As String, ByVal value As Double)
            StringDesc = desc
            ValueID = value
        End Sub

        Public Property Description() As String
            Get
                Return StringDesc
            End Get
            Set(ByVal value As String)
                StringDesc = value
            End Set
        End Property

        Public Property Value() As Double
            Get
                Return ValueID
            End Get
            Set(ByVal value As Double)
                ValueID = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Payment condition last picked in cmbCondicaoPGTO; its Value is saved as
    ''' FormaPgtoAdiantamento and used to look up the title type.
    ''' </summary>
    Dim fCondPGTO As DescricaoValor
    ''' <summary>
    ''' Items behind cmbTerminal, with the same blank entry at index 0 as the payment list.
    ''' </summary>
    Dim fComboTerminal As New ArrayList
    ''' <summary>
    ''' Terminal last picked in cmbTerminal; its Value is stored on the advance installment and
    ''' saved as the default for the next order.
    ''' </summary>
    Dim fTerminal As DescricaoValor
    Public Sub New()
        InitializeComponent()
        pbFormPrincipal.AplicaEstiloFonteOutlined(lblComandaClienteOutLine)
    End Sub
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        cmdOK.Background = pbVetImagensTelaPrincipal.Item(18)
        cmdCancelar.Background = pbVetImagensTelaPrincipal.Item(19)
        TeleEntregaOBS.Background = pbVetImagensTelaPrincipal.Item(54)
        ' For a pickup order the delivery options panel is hidden and the window shortened, since
        ' those lists are loaded only for delivery orders.
        If pbComandaVemBuscar > 0 Then
            pEntregas.Visibility = Windows.Visibility.Collapsed
            TeleEntregaOBS.Height = 330 ' Colapsando a tela quando vou buscar
        End If
        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual
        ' Both combos must be filled before CarregaObservacao, which selects the saved payment
        ' condition among their items; the option lists load only for delivery orders.
        CarregaTerminaisPDV()
        CarregaCondicoesPGTO()
        CarregaObservacao()
        If pbComandaTeleEntrega > 0 Then CarregaOpcoes()
    End Sub
    ''' <summary>
    ''' Rebuilds the payment-condition combo from CondicoesPgto sorted by name, with a blank first
    ''' item so the condition can be left unset.
    ''' </summary>
    Private Sub CarregaCondicoesPGTO()
        Dim TblCondicoes As New Recordset
        Dim lSQL As String
        lSQL = "select Codigo, Nome From CondicoesPgto ORder by Nome"
        cmbCondicaoPGTO.Items.Clear()
        fComboCondPGTO.Clear()
        fComboCondPGTO.Add(New DescricaoValor("", 0))
        TblCondicoes.OpenService(lSQL, "CondicoesPgto", "GERAL", False, True, 0)
        While TblCondicoes.EOF = False
            fComboCondPGTO.Add(New DescricaoValor(TblCondicoes.Fields("Nome"), TblCondicoes.Fields("Codigo")))
            TblCondicoes.MoveNext()
        End While
        cmbCondicaoPGTO.ItemsSource = fComboCondPGTO
        cmbCondicaoPGTO.DisplayMemberPath = "Description"
        cmbCondicaoPGTO.SelectedValuePath = "Value"
    End Sub
    ''' <summary>
    ''' Fills the terminal combo with labels whose code is zero-padded to the width of the largest
    ''' code, then preselects the terminal saved by the last GravaOpcoes.
    ''' </summary>
    Private Sub CarregaTerminaisPDV()
        Dim TblTerminalPDV As New Recordset
        Dim lFormat As String = "0"
        ' Default terminal remembered under the per-process settings key AdiantamentoTerminalPDV;
        ' a missing value comes back as an empty string, treated below as 0.
        Dim lCodPDVAdiantamento As String = glCommander.ValNull(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "AdiantamentoTerminalPDV", ""), "")
        Dim lSQL As String = "select (Select Max(Codigo) From PDVTerminal) as MaxCodigo, Codigo, Nome from PDVTerminal ORder by Codigo"
        cmbTerminal.Items.Clear()
        fComboTerminal.Clear()
        fComboTerminal.Add(New DescricaoValor("", 0))
        TblTerminalPDV.OpenService(lSQL, "PDVTerminal", "GERAL", False, True, 0)
        ' The padding mask comes from MaxCodigo, which every row carries. With a largest code of
        ' 120, Str gives " 120", trimmed to three digits; StrDup gives "000", and Format(0, "000")
        ' returns "000", so code 7 shows as "007 - Name".
        If TblTerminalPDV.EOF = False Then
            lFormat = Format(0, StrDup(Len(Trim(Str(TblTerminalPDV.Fields("MaxCodigo")))), "0"))
        End If
        While TblTerminalPDV.EOF = False
            fComboTerminal.Add(New DescricaoValor(Format(TblTerminalPDV.Fields("Codigo"), lFormat) & " - " & TblTerminalPDV.Fields("Nome"), TblTerminalPDV.Fields("Codigo")))
            TblTerminalPDV.MoveNext()
        End While
        cmbTerminal.ItemsSource = fComboTerminal
        cmbTerminal.DisplayMemberPath = "Description"
        cmbTerminal.SelectedValuePath = "Value"
        If lCodPDVAdiantamento = "" Then lCodPDVAdiantamento = "0"
        ' With no saved terminal the blank entry is selected; otherwise the saved code string is
        ' converted to a number and matched against the item values.
        If lCodPDVAdiantamento = "0" Then cmbTerminal.SelectedIndex = 0 Else SelecionaTerminalPDVAdiantamento(lCodPDVAdiantamento)
    End Sub
    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdOK.Click
        OKGravar()
    End Sub
    ''' <summary>
    ''' Saves only when VerificaAdiantamento accepts the advance. Pickup orders pass empty option
    ''' lists because GravaOpcoes writes only the observation, advance and date for them. The window
    ''' closes after saving and stays open on a failed check so the highlighted combo can be filled.
    ''' </summary>
    Public Sub OKGravar()
        If VerificaAdiantamento() = True Then
            If pbComandaTeleEntrega > 0 Then
                GravaOpcoes(RetornaOpcaoEntrega(), RetornaOpcaoTeleEntrega(), RetornaOpcaoAdicionais(), RetornaOpcaoQtdeAdicionais(), RetornaOpcaoFormaPgto())
            Else
                GravaOpcoes("", "", "", "", "")
            End If
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Closes without saving and raises the glTeleEntregaVoltarSemFinalizar flag for the caller.
    ''' </summary>
    Private Sub CmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdCancelar.Click
        glTeleEntregaVoltarSemFinalizar = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns the Codigo of the first row ticked in ListBoxEntrega, or an empty string if none;
    ''' only one delivery option is kept even when several rows are ticked.
    ''' </summary>
    Public Function RetornaOpcaoEntrega() As String
        Dim lEntrega As String = ""
        For Each Item In ListBoxEntrega.Items
            If Item("Selecionado") = 1 Then
                lEntrega = Item("Codigo")
                Exit For
            End If
        Next
        Return lEntrega
    End Function
    ''' <summary>
    ''' Same first-ticked rule as RetornaOpcaoEntrega, applied to the ListBoxTeleEntrega rows.
    ''' </summary>
    Public Function RetornaOpcaoTeleEntrega() As String
        Dim lTeleEntrega As String = ""
        For Each Item In ListBoxTeleEntrega.Items
            If Item("Selecionado") = 1 Then
                lTeleEntrega = Item("Codigo")
                Exit For
            End If
        Next
        Return lTeleEntrega
    End Function
    ''' <summary>
    ''' Builds a comma list of the codes of ticked extras with a quantity above zero, in list order.
    ''' RetornaOpcaoQtdeAdicionais uses the same filter and order, so the two lists line up by
    ''' position: ticked A with quantity 2, unticked B and ticked C with 3 give "A,C" and "2,3".
    ''' CarregaOpcoes relies on that alignment when restoring quantities.
    ''' </summary>
    Public Function RetornaOpcaoAdicionais() As String
        Dim lAdicionais As String = ""
        Dim lRowNumber As Integer
        For Each Item In ListBoxAdicionais.Items
            If Item("Selecionado") = 1 And CInt(Item("Qtde")) > 0 Then
                If lAdicionais = "" Then
                    lAdicionais = Item("Codigo")
                Else
                    lAdicionais = lAdicionais & "," & Item("Codigo")
                End If
            End If
            lRowNumber = lRowNumber + 1
        Next
        Return lAdicionais
    End Function
    ''' <summary>
    ''' Quantity counterpart of RetornaOpcaoAdicionais; changing the filter in only one of them
    ''' would misalign the stored lists.
    ''' </summary>
    Public Function RetornaOpcaoQtdeAdicionais() As String
        Dim lQtde As String = ""
        Dim lRowNumber As Integer
        For Each Item In ListBoxAdicionais.Items
            If Item("Selecionado") = 1 And CInt(Item("Qtde")) > 0 Then
                If lQtde = "" Then
                    lQtde = Item("Qtde")
                Else
                    lQtde = lQtde & "," & Item("Qtde")
                End If
            End If
            lRowNumber = lRowNumber + 1
        Next
        Return lQtde
    End Function
    ''' <summary>
    ''' Unlike the delivery lists, every ticked payment option is kept, joined with commas.
    ''' </summary>
    Public Function RetornaOpcaoFormaPgto() As String
        Dim lFormaPgto As String = ""
        For Each Item In ListBoxFormaPgto.Items
            If Item("Selecionado") = 1 Then
                If lFormaPgto = "" Then
                    lFormaPgto = Item("Codigo")
                Else
                    lFormaPgto = lFormaPgto & "," & Item("Codigo")
                End If
            End If
        Next
        Return lFormaPgto
    End Function
    ''' <summary>
    ''' Loads the order row from ComandaTeleEntrega or, for a pickup, ComandaVemBuscar. It fills the
    ''' observation, delivery quantity, advance amount and heading label, then selects the advance
    ''' payment condition.
    ''' </summary>
    Public Sub CarregaObservacao()
        Dim lTblTeleEntregaOBS As New Recordset
        Dim lPedido As Double
        Dim lTabela As String
        lPedido = pbComandaTeleEntrega
        lTabela = "ComandaTeleEntrega"
        ' Pickup orders use a left join and also return the client code, so an order with no
        ' registered client still loads and can show the name typed on the order itself.
        If pbComandaVemBuscar > 0 Then
            lPedido = pbComandaVemBuscar
            lTabela = "ComandaVemBuscar"
            glSQL1 = "Select " & lTabela & ".*, "
            glSQL1 = glSQL1 & "Isnull(Forcli.Nome, '') as NomeCliente, Isnull(Forcli.Codigo, 0) as CodigoCliente, " & lTabela & ".Nome "
            glSQL1 = glSQL1 & "from " & lTabela & " "
            glSQL1 = glSQL1 & "Left join Forcli on Forcli.Codigo = " & lTabela & ".Cliente  "
            glSQL1 = glSQL1 & "where " & lTabela & " = " & lPedido
        Else
            glSQL1 = "Select " & lTabela & ".*, "
            glSQL1 = glSQL1 + "Isnull(Forcli.Nome, '') as NomeCliente "
            glSQL1 = glSQL1 & "from " & lTabela & " "
            ' Delivery orders use an inner join, so an order whose client is absent from Forcli
            ' returns no row and the fields are left unchanged.
            glSQL1 = glSQL1 & "inner join Forcli on Forcli.Codigo = " & lTabela & ".Cliente "
            glSQL1 = glSQL1 & "where " & lTabela & " = " & lPedido
        End If
        lTblTeleEntregaOBS.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If lTblTeleEntregaOBS.EOF = False Then
            txtObservacao.Text = glCommander.ValNull(lTblTeleEntregaOBS.Fields("Observacao"), "")
            Dim lNome As String
            If pbComandaTeleEntrega > 0 Then
                txtQtdeTeleEntrega.Text = glCommander.ValNull(lTblTeleEntregaOBS.Fields("QtdeTeleEntrega"), "**")
                ' A stored delivery quantity of 0 is shown as 1.
                If txtQtdeTeleEntrega.Text = "0" Then txtQtdeTeleEntrega.Text = "1"
                lNome = lTblTeleEntregaOBS.Fields("NomeCliente")
            Else
                ' CodigoCliente comes from Isnull(..., 0), so 0 means no matching client and the
                ' order's own Nome is shown instead.
                If lTblTeleEntregaOBS.Fields("CodigoCliente") = 0 Then
                    lNome = lTblTeleEntregaOBS.Fields("Nome")
                Else
                    lNome = lTblTeleEntregaOBS.Fields("NomeCliente")
                End If
            End If
            txtAdiantamento.Text = lTblTeleEntregaOBS.Fields("ValorAdiantamento")
            FormataNumero2CasasDecimais(txtAdiantamento)
            lblComandaClienteOutLine.Text = "Comanda: " & lPedido & " - " & lNome
            ' A saved condition wins; otherwise the terminal's default advance condition is used,
            ' and an empty default selects the blank entry.
            If lTblTeleEntregaOBS.Fields("FormaPgtoAdiantamento") > 0 Then
                SelecionaFormaPagamentoAdiantamento(lTblTeleEntregaOBS.Fields("FormaPgtoAdiantamento"))
            Else
                Dim lCondPGTO As String
                lCondPGTO = glTerminalPDVCondicaoPGTOAdiantamento
                If lCondPGTO = "" Then lCondPGTO = "0"
                If lCondPGTO = "0" Then cmbCondicaoPGTO.SelectedIndex = 0 Else SelecionaFormaPagamentoAdiantamento(lCondPGTO)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects the combo item whose Value equals the given code. When none matches, the current
    ''' selection stays; zero or negative codes are ignored.
    ''' </summary>
    Private Sub SelecionaFormaPagamentoAdiantamento(ByVal byFormaPGTO As Double)
        If byFormaPGTO > 0 Then
            Dim I As Integer
            For I = 0 To cmbCondicaoPGTO.Items.Count - 1
                Dim DescrValor As DescricaoValor = cmbCondicaoPGTO.Items.Item(I)
                If byFormaPGTO = DescrValor.Value Then
                    cmbCondicaoPGTO.SelectedIndex = I
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Selects the terminal item whose Value equals the given code. When no item matches, the loop
    ''' reaches index Count, reading it raises an exception, and the catch selects the blank first
    ''' entry.
    ''' </summary>
    Private Sub SelecionaTerminalPDVAdiantamento(ByVal byTerminalPDV As Double)
        If byTerminalPDV > 0 Then
            Dim I As Integer
            For I = 0 To cmbTerminal.Items.Count
                Dim DescrValor As DescricaoValor
                Try
                    DescrValor = cmbTerminal.Items.Item(I)
                    If byTerminalPDV = DescrValor.Value Then
                        cmbTerminal.SelectedIndex = I
                        Exit For
                    End If
                Catch ex As Exception
                    cmbTerminal.SelectedIndex = 0
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Binds four option lists from TouchTeleEntregaOpcoes, each filtered by a different Tipo value
    ''' and starting with Selecionado 0. It then ticks the options saved in the order's Entrega,
    ''' TeleEntrega, Adicionais and FormaPgto comma lists. Saved codes are matched to list rows by
    ''' Nome, so every row with that name is ticked.
    ''' </summary>
    Public Sub CarregaOpcoes()
        Dim TblTeleEntrega As New Recordset
        Dim TblTeleEntregaOPcoes As New Recordset
        Dim TblFormaPGTO As New Recordset
        Dim TblComandaTeleEntrega As New Recordset
        Dim TblTeleEntregaOpcoesAlt As New Recordset
        ' For priced options the SQL appends the price to the name, swapping '.' and ',' through a
        ' ';' placeholder, so "5.50" shows as "(R$ 5,50)"; this list is not filtered by Inativo.
        glSQL2 = "Select 0 as Selecionado, TouchTeleEntregaOpcoes.Codigo, case when Valor > 0 then Nome + ' (R$ ' + Replace(Replace(Replace(Convert(varchar(1000), Valor), '.', ';'), ',', '.'), ';', ',') + ')' else Nome end as Nome From TouchTeleEntregaOpcoes where Tipo = 0 Order by Codigo"
        TblTeleEntrega.OpenService(glSQL2, "ComandaTeleEntregaOpcoes", "GERAL", False, True, 0)
        ListBoxEntrega.ItemsSource = TblTeleEntrega.DataTable.DefaultView
        glSQL2 = "Select 0 as Selecionado, TouchTeleEntregaOpcoes.Codigo, TouchTeleEntregaOpcoes.Nome From TouchTeleEntregaOpcoes where Tipo = 3 AND ISNULL(Inativo, 0) = 0 Order by Codigo"
        TblTeleEntregaOPcoes.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
        ListBoxTeleEntrega.ItemsSource = TblTeleEntregaOPcoes.DataTable.DefaultView
        ' Qtde starts at 1, and RowNumber is filled in the loop below.
        glSQL2 = "Select 0 as Selecionado, TouchTeleEntregaOpcoes.Codigo, TouchTeleEntregaOpcoes.Nome, 1 as Qtde, 0 as RowNumber From TouchTeleEntregaOpcoes where Tipo = 1 AND ISNULL(Inativo, 0) = 0 Order by Codigo"
        mTblAdicionais.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
        Dim lRowNumber As Integer
        ' Numbers the rows 0, 1, 2 in DataTable order. The unsorted DefaultView keeps that order,
        ' so a row's RowNumber is its index in both the DataTable and the list, which the quantity
        ' handlers use to address rows.
        While mTblAdicionais.EOF = False
            mTblAdicionais.Fields("RowNumber") = lRowNumber
            lRowNumber = lRowNumber + 1
            mTblAdicionais.MoveNext()
        End While
        ListBoxAdicionais.ItemsSource = mTblAdicionais.DataTable.DefaultView
        glSQL2 = "Select 0 as Selecionado, TouchTeleEntregaOpcoes.Codigo, TouchTeleEntregaOpcoes.Nome From TouchTeleEntregaOpcoes where Tipo = 2 AND ISNULL(Inativo, 0) = 0 Order by Codigo"
        TblFormaPGTO.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
        ListBoxFormaPgto.ItemsSource = TblFormaPGTO.DataTable.DefaultView
        glSQL1 = "select Entrega from ComandaTeleEntrega where ComandaTeleEntrega = " & pbComandaTeleEntrega
        TblComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If TblComandaTeleEntrega.EOF = False Then
            Dim lOpcoes() As String = Split(TblComandaTeleEntrega.Fields("Entrega"), ",")
            ' Splitting an empty string yields one empty element, so this check skips orders with
            ' nothing saved.
            If lOpcoes(0) <> "" Then
                For Each lOpc In lOpcoes
                    ' The lookup rebuilds the same priced name as the list query, so the Nome
                    ' comparison below matches the displayed text.
                    glSQL2 = "select case when TouchTeleEntregaOpcoes.Valor > 0 then TouchTeleEntregaOpcoes.Nome + ' (R$ ' + Replace(Replace(Replace(Convert(varchar(1000), TouchTeleEntregaOpcoes.Valor), '.', ';'), ',', '.'), ';', ',') + ')' else TouchTeleEntregaOpcoes.Nome end as Nome from TouchTeleEntregaOpcoes where Codigo = " & lOpc & " AND ISNULL(Inativo, 0) = 0 "
                    TblTeleEntregaOpcoesAlt.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
                    For Each Item In ListBoxEntrega.Items
                        If TblTeleEntregaOpcoesAlt.Fields("Nome") = Item("Nome") Then
                            Item("Selecionado") = 1
                        End If
                    Next
                Next
            End If
        End If
        glSQL1 = "select TeleEntrega from ComandaTeleEntrega where ComandaTeleEntrega = " & pbComandaTeleEntrega
        TblComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If TblComandaTeleEntrega.EOF = False Then
            Dim lOpcoes() As String = Split(TblComandaTeleEntrega.Fields("TeleEntrega"), ",")
            If lOpcoes(0) <> "" Then
                For Each lOpc In lOpcoes
                    glSQL2 = "select Nome from TouchTeleEntregaOpcoes where Codigo = " & lOpc & " AND ISNULL(Inativo, 0) = 0 "
                    TblTeleEntregaOpcoesAlt.OpenService(glSQL2, "TouchTeleentregaOpcoes", "GERAL", False, True, 0)
                    For Each Item In ListBoxTeleEntrega.Items
                        If TblTeleEntregaOpcoesAlt.Fields("Nome") = Item("Nome") Then
                            Item("Selecionado") = 1
                        End If
                    Next
                Next
            End If
        End If
        glSQL1 = "select Adicionais, ISNULL(QtdeAdicionais, '') as QtdeAdicionais from ComandaTeleEntrega where ComandaTeleEntrega = " & pbComandaTeleEntrega
        TblComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If TblComandaTeleEntrega.EOF = False Then
            Dim lRowNum As Integer = 0
            Dim lOpcoes() As String = Split(TblComandaTeleEntrega.Fields("Adicionais"), ",")
            ' QtdeAdicionais is parallel to Adicionais, so lRowNum, advanced once per saved code,
            ' picks the quantity at the same position. The UBound check leaves Qtde at 1 when the
            ' quantity list is shorter or the entry is empty.
            Dim lQtdeAdic() As String = Split(TblComandaTeleEntrega.Fields("QtdeAdicionais"), ",")
            If lOpcoes(0) <> "" Then
                For Each lOpc In lOpcoes
                    glSQL2 = "select Nome, 1 as Qtde from TouchTeleEntregaOpcoes where Codigo = " & lOpc & " AND ISNULL(Inativo, 0) = 0 "
                    TblTeleEntregaOpcoesAlt.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
                    Dim l As Integer = 0
                    For Each Item In ListBoxAdicionais.Items
                        If TblTeleEntregaOpcoesAlt.Fields("Nome") = Item("Nome") Then
                            Item("Selecionado") = 1
                            If lRowNum <= UBound(lQtdeAdic) AndAlso lQtdeAdic(lRowNum) <> "" Then Item("Qtde") = lQtdeAdic(lRowNum)
                        End If
                        l = l + 1
                    Next
                    lRowNum = lRowNum + 1
                Next
            End If
        End If
        glSQL1 = "select FormaPgto from ComandaTeleEntrega where ComandaTeleEntrega = " & pbComandaTeleEntrega
        TblComandaTeleEntrega.OpenService(glSQL1, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If TblComandaTeleEntrega.EOF = False Then
            Dim lOpcoes() As String = Split(TblComandaTeleEntrega.Fields("FormaPgto"), ",")
            If lOpcoes(0) <> "" Then
                For Each lOpc In lOpcoes
                    glSQL2 = "select Nome from TouchTeleEntregaOpcoes where Codigo = " & lOpc & " AND ISNULL(Inativo, 0) = 0 "
                    TblTeleEntregaOpcoesAlt.OpenService(glSQL2, "TouchTeleEntregaOpcoes", "GERAL", False, True, 0)
                    For Each Item In ListBoxFormaPgto.Items
                        If TblTeleEntregaOpcoesAlt.Fields("Nome") = Item("Nome") Then
                            Item("Selecionado") = 1
                        End If
                    Next
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the order's fields with one UPDATE on the table chosen by the globals, then records
    ''' the advance title and the terminal default. Finally it clears pbComandaTeleEntrega,
    ''' pbClienteComandaTeleEntregaVemBuscar and pbComandaVemBuscar. GravaTituloAdiantamento reads
    ''' those globals, so it must run before they are cleared.
    ''' </summary>
    Public Sub GravaOpcoes(ByVal byEntrega As String, ByVal byTeleEntrega As String, ByVal byAdicionais As String, ByVal byQtdeAdicionais As String, ByVal byFormaPgto As String)
        ' The delivery date and time come from the glDataEntregar and glHoraEntregar globals,
        ' joined into one value and written as "yyyy-MM-dd HH:mm".
        Dim lData As Date = CDate(glDataEntregar & " " & glHoraEntregar)
        Dim lFormaPGTO As Double = 0
        ' With no condition ever selected, 0 is written as the advance payment condition.
        If fCondPGTO IsNot Nothing Then lFormaPGTO = fCondPGTO.Value
        Dim lComando As String
        If pbComandaTeleEntrega > 0 Then
            Dim lQtde As Integer = txtQtdeTeleEntrega.Text
            ' The delivery quantity is stored as 0 when no TeleEntrega option is ticked.
            If byTeleEntrega = "" Then lQtde = 0
            ' Single quotes in the observation are doubled so the text stays inside its SQL
            ' literal.
            lComando = "Update ComandaTeleEntrega Set " &
            "Observacao = '" & Replace(txtObservacao.Text, "'", "''") & "', " &
            "Entrega = '" & byEntrega & "', " &
            "TeleEntrega = '" & byTeleEntrega & "', " &
            "Adicionais = '" & byAdicionais & "', " &
            "QtdeAdicionais = '" & byQtdeAdicionais & "', " &
            "FormaPgto = '" & byFormaPgto & "', " &
            "QtdeTeleEntrega = " & lQtde & ", " &
            "ValorAdiantamento = " & Str(txtAdiantamento.Text) & ", " &
            "FormaPgtoAdiantamento = " & lFormaPGTO & ", " &
            "DataEntregar = '" & lData.ToString("yyyy-MM-dd HH:mm") & "' " &
            "where ComandaTeleEntrega = " & pbComandaTeleEntrega
        Else
            lComando = "Update ComandaVemBuscar Set " &
            "Observacao = '" & Replace(txtObservacao.Text, "'", "''") & "', " &
            "ValorAdiantamento = " & Str(txtAdiantamento.Text) & ", " &
            "FormaPgtoAdiantamento = " & lFormaPGTO & ", " &
            "DataEntregar = '" & lData.ToString("yyyy-MM-dd HH:mm") & "' " &
            "where ComandaVemBuscar = " & pbComandaVemBuscar
        End If
        Service.ExecuteService(lComando, "GERAL", Guid.NewGuid(), False, True)
        ' The advance title is written only for a positive amount. The terminal is saved each time
        ' as the default that CarregaTerminaisPDV preselects next.
        If CDec(txtAdiantamento.Text) > 0 Then GravaTituloAdiantamento(txtAdiantamento.Text)
        SaveSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "AdiantamentoTerminalPDV", fTerminal.Value)
        pbComandaTeleEntrega = 0
        pbClienteComandaTeleEntregaVemBuscar = 0
        pbComandaVemBuscar = 0
    End Sub
    ''' <summary>
    ''' Accepts any advance of zero or less. A positive advance needs a non-blank payment condition
    ''' and then a non-blank terminal; each failure shows a message and opens the missing combo.
    ''' </summary>
    Public Function VerificaAdiantamento() As Boolean
        Dim lValor As String = txtAdiantamento.Text
        If CDec(lValor) > 0 Then
            If cmbCondicaoPGTO.SelectedIndex > 0 Then
            Else
                ExibeMensagem("Para dar um valor de adiantamento selecione também uma Forma de Pagamento !", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                cmbCondicaoPGTO.Focus()
                cmbCondicaoPGTO.IsDropDownOpen = True
                Return False
            End If
            If cmbTerminal.SelectedIndex > 0 Then
                Return True
            Else
                ExibeMensagem("Para dar um valor de adiantamento selecione também um Terminal !", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                cmbTerminal.Focus()
                cmbTerminal.IsDropDownOpen = True
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Replaces the receivable title for this order's advance. It reads the order with its seller
    ''' and deletes any Titulo with the same ControleNota and Titulo number. It then inserts a
    ''' Titulo header and one TituloParcelas row due today, linked through the id that
    ''' ExecuteServiceID returns.
    ''' </summary>
    Public Sub GravaTituloAdiantamento(ByVal byValor As String)
        Dim rET As New Recordset
        Dim rCondPGT As New Recordset
        Dim rTitulo As New Recordset
        Dim lSQL As String = "select top 1 ComandaTeleEntrega.*, Comanda.Vendedor from ComandaTeleEntrega Inner Join Comanda on Comanda.Comanda = ComandaTeleEntrega.ComandaTeleEntrega where ComandaTeleEntrega = " & pbComandaTeleEntrega
        ' The pickup query aliases its key as ComandaTeleEntrega so the field reads below work for
        ' both order types.
        If pbComandaVemBuscar > 0 Then lSQL = "select top 1 ComandaVemBuscar.*, ComandaVemBuscar.ComandaVemBuscar as ComandaTeleEntrega, Comanda.Vendedor from ComandaVemBuscar Inner Join Comanda on Comanda.Comanda = ComandaVemBuscar.ComandaVemBuscar where ComandaVemBuscar = " & ValorSQL(pbComandaVemBuscar, Recordset.TP.Numerico)
        rET.OpenService(lSQL, "ComandaTeleEntrega", "GERAL", False, True, 0)
        If rET.EOF Then Exit Sub
        ' Deleting before inserting keeps repeated saves from leaving more than one title for the
        ' same order.
        Service.ExclusaoService("Titulo", String.Format("WHERE ControleNota = {0} AND Titulo = {1}", rET.Fields("Controle"), ValorSQL(rET.Fields("ComandaTeleEntrega"), Recordset.TP.Numerico)), "CRP0001")
        rTitulo.Clear()
        rCondPGT.OpenService("Select tipocontas from condicoespgto where Codigo = " & fCondPGTO.Value, "ComandaTeleEntrega", "GERAL", False, True, 0)
        ' If the selected condition is not found, the old title stays deleted and no new one is
        ' written.
        If rCondPGT.EOF Then Exit Sub
        rTitulo.Add("Controle", "@Controle", Recordset.TP._raw)
        rTitulo.Add("CONTROLEnota", rET.Fields("Controle"), Recordset.TP._number)
        rTitulo.Add("recpag", 0, Recordset.TP._number)
        rTitulo.Add("serie", 15, Recordset.TP._string)
        rTitulo.Add("filial", glTblEmpresa.Fields("Codigo"), Recordset.TP._number)
        rTitulo.Add("titulo", rET.Fields("ComandaTeleEntrega"), Recordset.TP._number)
        rTitulo.Add("forcli", rET.Fields("Cliente"), Recordset.TP._raw)
        rTitulo.Add("Vendedor", rET.Fields("Vendedor"), Recordset.TP._number)
        rTitulo.Add("valortitulo", byValor, Recordset.TP._number)
        rTitulo.Add("parcelas", 1, Recordset.TP._number)
        rTitulo.Add("Nivel", 15, Recordset.TP._number)
        glCommander.AtribuirDataOperador(rTitulo)
        Dim lretId As Double = Service.ExecuteServiceID(String.Format("INSERT INTO Titulo {0}", rTitulo.Insert(False)), "CRP0001", Guid.NewGuid(), False, True)
        rTitulo.Clear()
        rTitulo.Add("Controle", "@Controle", Recordset.TP._raw)
        ' tipocontas from the chosen payment condition sets the installment type; DataVcto and
        ' data are given as SQL expressions so the database's current date is used.
        rTitulo.Add("tipo", rCondPGT.Fields("tipocontas"), Recordset.TP._raw)
        rTitulo.Add("ControleTitulo", lretId, Recordset.TP._number)
        rTitulo.Add("parcela", 1, Recordset.TP._number)
        rTitulo.Add("valor", byValor, Recordset.TP._number)
        rTitulo.Add("DataVcto", "CAST(GETDATE() AS date)", Recordset.TP._raw)
        rTitulo.Add("data", "CAST(GETDATE() AS date)", Recordset.TP._raw)
        rTitulo.Add("FilialOrigem", 1, Recordset.TP._number)
        rTitulo.Add("Comentario", "TELE ENTREGA", Recordset.TP._string)
        rTitulo.Add("Impresso", 1, Recordset.TP._number)
        rTitulo.Add("Portador", 0, Recordset.TP._number)
        rTitulo.Add("Terminal", fTerminal.Value, Recordset.TP._number)
        glCommander.AtribuirDataOperador(rTitulo)
        Dim lretid2 As Double = Service.ExecuteServiceID(String.Format("INSERT INTO TituloParcelas {0}", rTitulo.Insert(False)), "CRP0001", Guid.NewGuid(), False, True)
    End Sub
    ''' <summary>
    ''' Moves the caret to the end of the observation, launches osk.exe when the terminal uses the
    ''' virtual keyboard, and focuses the box. Launch errors are ignored under On Error Resume Next;
    ''' later errors jump to L0 and are shown in a message box.
    ''' </summary>
    Public Sub AbrirTecladoVirtualOBS()
        txtObservacao.SelectionStart = Len(txtObservacao.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo L0
            fOSK = True
        End If
        txtObservacao.Focus()
        txtObservacao.SelectionStart = txtObservacao.Text.Length
        Exit Sub
L0:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Same steps as AbrirTecladoVirtualOBS for the quantity box stored in fTxt.
    ''' </summary>
    Public Sub AbrirTecladoVirtual()
        fTxt.SelectionStart = Len(fTxt.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo L0
            fOSK = True
        End If
        fTxt.Focus()
        Exit Sub
L0:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Same steps as AbrirTecladoVirtualOBS for the delivery quantity box.
    ''' </summary>
    Public Sub AbrirTecladoVirtualTeleEntrega()
        txtQtdeTeleEntrega.SelectionStart = Len(txtQtdeTeleEntrega.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo L0
            fOSK = True
        End If
        txtQtdeTeleEntrega.Focus()
        Exit Sub
L0:
        MsgBox("Função AbrirTecladoVirtualTeleEntrega" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Same steps as AbrirTecladoVirtualOBS for the advance box.
    ''' </summary>
    Public Sub AbrirTecladoVirtualAdiantamento()
        txtAdiantamento.SelectionStart = Len(txtAdiantamento.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo L0
            fOSK = True
        End If
        txtAdiantamento.Focus()
        Exit Sub
L0:
        MsgBox("Função AbrirTecladoVirtualTeleEntrega" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Ends every running process named osk, including ones this window did not start, ignoring
    ''' errors from Kill. Focus moves to the OK button only when this window had opened the
    ''' keyboard.
    ''' </summary>
    Public Sub FecharTecladoVirtual()
        Dim lProcessosOSK() As Process = Process.GetProcessesByName("osk")
        On Error Resume Next
        For Each item As Process In lProcessosOSK
            item.Kill()
        Next
        On Error GoTo L0
        If fOSK Then
            fOSK = False
            cmdOK.Focus()
        End If
        Exit Sub
L0:
        MsgBox("Função FecharTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Escape behaves like Cancel.
    ''' </summary>
    Private Sub TeleEntregaOBS_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CmdCancelar_Click(sender, e)
        End If
    End Sub
    Private Sub TxtQtdeTeleEntrega_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtQtdeTeleEntrega.GotFocus
        AbrirTecladoVirtualTeleEntrega()
    End Sub
    ''' <summary>
    ''' On leaving, the quantity keeps only its digits, and 0 is replaced by 1, matching
    ''' CarregaObservacao.
    ''' </summary>
    Private Sub TxtQtdeTeleEntrega_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtQtdeTeleEntrega.LostFocus
        FecharTecladoVirtual()
        txtQtdeTeleEntrega.Text = glCommander.ValNull(glCommander.SoNumeros(txtQtdeTeleEntrega.Text, ""), "**")
        If txtQtdeTeleEntrega.Text = "0" Then txtQtdeTeleEntrega.Text = "1"
    End Sub
    ''' <summary>
    ''' Selecting the whole advance text lets the next input replace it instead of appending to it.
    ''' </summary>
    Private Sub TxtAdiantamento_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtAdiantamento.GotFocus
        AbrirTecladoVirtualAdiantamento()
        Dim lTxt As TextBox = sender
        txtAdiantamento.Focus()
        lTxt.SelectAll()
    End Sub
    Private Sub TxtAdiantamento_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtAdiantamento.LostFocus
        FecharTecladoVirtual()
        ' A non-numeric advance is reset to "0,00" and focus returned, so VerificaAdiantamento and
        ' GravaOpcoes can convert it with CDec.
        If IsNumeric(txtAdiantamento.Text) = False Then
            ExibeMensagem("Valor inválido!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
            txtAdiantamento.Text = "0,00"
            txtAdiantamento.Focus()
            Dim lTxt As TextBox = sender
            lTxt.Focus()
            lTxt.SelectAll()
        Else
            Dim lTxt As TextBox = sender
            FormataNumero2CasasDecimais(lTxt)
        End If
    End Sub
    ''' <summary>
    ''' Formats with thousands groups and two decimals using the current culture's separators, e.g.
    ''' 1234.5 becomes "1,234.50" or "1.234,50".
    ''' </summary>
    Public Sub FormataNumero2CasasDecimais(ByVal byTextBox As TextBox)
        byTextBox.Text = Format(CDec(byTextBox.Text), "###,###,##0.00")
    End Sub
    ''' <summary>
    ''' Column 3 of the extras query is Qtde (Selecionado, Codigo, Nome, Qtde, RowNumber). Clicking
    ''' a row not yet marked selected therefore sets its quantity to 1 in the backing table,
    ''' addressed by RowNumber.
    ''' </summary>
    Private Sub ChkAdicional_Click(sender As Object, e As RoutedEventArgs)
        If sender.datacontext("Selecionado") <> 1 Then
            mTblAdicionais.DataTable.Rows(sender.datacontext("RowNumber"))(3) = 1
        End If
    End Sub
    ''' <summary>
    ''' Remembers the clicked row so typed quantities go to it.
    ''' </summary>
    Private Sub TxtQtdeAdicional_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        fPositionAdicional = sender.datacontext("RowNumber")
        AbrirTecladoVirtual()
    End Sub
    ''' <summary>
    ''' Rejects any typed text containing a non-digit.
    ''' </summary>
    Private Sub TxtQtdeAdicional_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        e.Handled = Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub
    ''' <summary>
    ''' Each key release copies the box's digits into the row, except the release of a space
    ''' swallowed by PreviewKeyDown.
    ''' </summary>
    Private Sub TxtQtdeAdicional_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If Not fKeySpace Then AtualizaListBoxQtde(sender)
        fKeySpace = False
    End Sub
    ''' <summary>
    ''' Stores the digits-only quantity in both the DataTable row and the list item at
    ''' fPositionAdicional, then puts the caret after the new text.
    ''' </summary>
    Public Sub AtualizaListBoxQtde(ByVal byObj As Object)
        Dim lTextBox As TextBox
        lTextBox = byObj
        Dim lqtde As Integer = glCommander.ValNull(glCommander.SoNumeros(lTextBox.Text, ""), "**")
        mTblAdicionais.DataTable.Rows(fPositionAdicional)("Qtde") = lqtde.ToString
        ListBoxAdicionais.Items.GetItemAt(fPositionAdicional)("Qtde") = lqtde.ToString
        fKeySpace = False
        lTextBox.SelectionStart = Len(ListBoxAdicionais.Items.GetItemAt(fPositionAdicional)("Qtde"))
    End Sub
    ''' <summary>
    ''' Space is blocked here because it does not reach PreviewTextInput's digit filter.
    ''' </summary>
    Private Sub TxtQtdeAdicional_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Space Then
            e.Handled = True
            fKeySpace = True
        End If
    End Sub
    Private Sub TxtHora_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        e.Handled = Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub
    ''' <summary>
    ''' fTxt and fPositionAdicional must be set before AbrirTecladoVirtual, which focuses fTxt.
    ''' </summary>
    Private Sub TxtQtdeAdicional_GotFocus(sender As Object, e As RoutedEventArgs)
        fTxt = sender
        fPositionAdicional = sender.datacontext("RowNumber")
        AbrirTecladoVirtual()
    End Sub
    Private Sub TxtQtdeAdicional_LostFocus(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub TxtObservacao_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        FecharTecladoVirtual()
    End Sub
    Private Sub TxtObservacao_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        AbrirTecladoVirtualOBS()
    End Sub
    ''' <summary>
    ''' Same steps as AbrirTecladoVirtualOBS for whichever box is passed in.
    ''' </summary>
    Public Sub AbrirTecladoVirtualSender(ByVal byTXT As TextBox)
        byTXT.SelectionStart = Len(byTXT.Text)
        If fUtilizarTecladoVirtual = True Then
            On Error Resume Next
            Process.Start("osk.exe")
            On Error GoTo L0
            fOSK = True
        End If
        byTXT.Focus()
        Exit Sub
L0:
        MsgBox("Função AbrirTecladoVirtual" & vbNewLine & "Erro: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Erro")
    End Sub
    ''' <summary>
    ''' Caches the chosen DescricaoValor; GravaOpcoes and GravaTituloAdiantamento read this field
    ''' rather than the combo.
    ''' </summary>
    Private Sub CmbCondicaoPGTO_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        fCondPGTO = cmbCondicaoPGTO.Items(cmbCondicaoPGTO.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Caches the chosen terminal for GravaOpcoes and GravaTituloAdiantamento.
    ''' </summary>
    Private Sub CmbTerminal_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        fTerminal = cmbTerminal.Items(cmbTerminal.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Enter in the advance box saves through OKGravar, with the same validation as the OK button.
    ''' </summary>
    Private Sub TxtAdiantamento_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            OKGravar()
        End If
    End Sub
End Class
