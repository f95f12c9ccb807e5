''' <summary>
''' Lets the user change the order status of one delivery or pickup comanda and, optionally, tell
''' the customer about it over WhatsApp. On load, BuscaComanda reads the comanda's header row into
''' fComanda, keeps the starting status in fStatusInicial and sets up the radio buttons; if no row
''' is found the form closes. Each radio button click puts the new status on fComanda and calls
''' SelecionaStatus, which writes it to the table chosen by fTipoComanda. When
''' glAbrirWhatsAposAlterarStatusDelivery is set, SelecionaStatus then loads the items and their
''' add-ons, builds the message and opens the wa.me link. The form closes after every attempted
''' change, whether it succeeded or not.
''' </summary>
Public Class FrmStatusEntrega

    ''' <summary>
    ''' Comanda number used in the WHERE clause of every lookup in this form.
    ''' </summary>
    Private fNumComanda As Double
    ''' <summary>
    ''' Status read at load time; SelecionaStatus compares against it so that clicking the
    ''' already-current option writes nothing.
    ''' </summary>
    Private fStatusInicial As Status
    ''' <summary>
    ''' Chooses both the lookup query and the table that AtualizarStatusComanda updates;
    ''' BuscaComanda may switch it from VemBuscar to TeleEntrega.
    ''' </summary>
    Private fTipoComanda As TipoComanda
    ''' <summary>
    ''' Shared state filled in stages: the header in BuscaComanda, the items in BuscaComandaItem,
    ''' and GetSetValor while the item text is built.
    ''' </summary>
    Private fComanda As New Comanda
    ''' <summary>
    ''' WhatsApp reads the message from the URL query string, so the message is percent-encoded
    ''' whole when it is built (a line break goes as %0A, an ampersand in a name as %26).
    ''' </summary>
    Private fQuebrarLinhaWhatsApp As String = vbLf

    ''' <summary>
    ''' Only stores the arguments; the database is not read until the Load event.
    ''' </summary>
    Public Sub New(byComanda As Double, byTipoComanda As TipoComanda)

        InitializeComponent()
        fNumComanda = byComanda
        fTipoComanda = byTipoComanda

    End Sub
    Private Sub FrmStatusEntrega_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        BuscaComanda()

    End Sub
    Private Sub BuscaComanda()

        Dim lsSql As String
        Dim lsCommandSql As String
        Dim lsCommandSql2 As String
        Dim loRs As New CentralCompumate.Net.Recordset

        ' The name is cut at the first space, so "Ana Souza" gives "Ana " (CHARINDEX is 4). A name
        ' with no space gives an empty string. A Tele.Endereco of 0 takes the client's own address
        ' from Forcli; any other value takes the matching Endereco row. The delivery option joins
        ' on either Entrega or TeleEntrega.
        lsCommandSql = "SELECT Tele.Controle, Tele.StatusPedido, ISNULL(TeleOpt.Retirar, 0) AS TipoEntrega, Tele.Origem, ISNULL(TeleOpt.Valor, 0) AS TeleValor, SUBSTRING(Tele.Nome, 1, CHARINDEX(' ', Tele.Nome, 1)) AS Nome, ISNULL(Forcli.Fone, '') AS Fone, 
                            (CASE Tele.Endereco WHEN 0 THEN
	                            Forcli.Endereco + ', ' + Forcli.NumeroEndereco + ' - ' + Forcli.Bairro + 
	                            CASE WHEN ISNULL(Forcli.EnderecoComplemento, '') <> '' THEN ', ' + Forcli.EnderecoComplemento ELSE '' END + ' - ' + Forcli.Cidade + ' - ' + Forcli.UF + ' - CEP: ' + Forcli.CEP
                            ELSE
	                            Endereco.Endereco + ', ' + Endereco.NumeroEndereco + ' - ' + Endereco.Bairro + CASE WHEN ISNULL(Endereco.EnderecoComplemento, '') <> '' THEN ', ' + Endereco.EnderecoComplemento ELSE '' END
	                            + ' - ' + Endereco.Cidade + ' - ' + Endereco.UF + ' - CEP: ' + Endereco.CEP 
                            END) AS Endereco,
                            ISNULL(Tele.FreteGratis, 0) AS FreteGratis, 
                            ISNULL(Pgto.Nome, '') AS FormaPgto,
                            ISNULL(Pgto.AbrirQrCode, 0) AS EnviarLinkPix 
                            FROM ComandaTeleEntrega AS Tele 
                            LEFT JOIN TouchTeleEntregaOpcoes AS TeleOpt ON Tele.Entrega = TeleOpt.Codigo OR Tele.TeleEntrega = TeleOpt.Codigo 
                            LEFT JOIN Forcli ON Tele.Cliente = forcli.Codigo 
                            LEFT JOIN Endereco ON Tele.Endereco = Endereco.Codigo 
                            LEFT JOIN TouchTeleEntregaOpcoes AS Pgto ON Tele.FormaPgto = Pgto.Codigo 
                            WHERE Tele.ComandaTeleEntrega = " & fNumComanda

        ' Returns the same column names as the delivery query, filled with fixed values, so the
        ' field reads below work for either query.
        lsCommandSql2 = "SELECT Buscar.Controle, ISNULL(Buscar.StatusPedido, 0) AS StatusPedido, 1 AS TipoEntrega, 0 AS Origem, 0 AS TeleValor, SUBSTRING(Buscar.Nome, 1, CHARINDEX(' ', Buscar.Nome, 1)) AS Nome, ISNULL(Forcli.Fone, '') AS Fone, 
					    '' AS Endereco, 0 AS FreteGratis, '' AS FormaPgto, 0 AS EnviarLinkPix 
					    FROM ComandaVemBuscar Buscar
					    LEFT JOIN Forcli ON Buscar.Cliente = Forcli.Codigo
					    WHERE Buscar.ComandaVemBuscar = " & fNumComanda

        'Se for tele entrega
        If fTipoComanda = TipoComanda.TeleEntrega Then
            lsSql = lsCommandSql
        Else
            'ou se for VemBuscar
            lsSql = lsCommandSql2
        End If

        'Executa o service
        loRs.OpenService(lsSql, "Comanda", "GERAL", False, True, 0)

        'Se não achou da segunda forma, tentar pela primeira 
        If loRs.EOF And fTipoComanda = TipoComanda.VemBuscar Then
            lsSql = lsCommandSql
            ' Switching the type here makes AtualizarStatusComanda update ComandaTeleEntrega
            ' instead of ComandaVemBuscar.
            fTipoComanda = TipoComanda.TeleEntrega
            'Executa o service
            loRs.OpenService(lsSql, "Comanda", "GERAL", False, True, 0)
        End If

        'Se nao achar nenhuma
        If loRs.EOF Then
            ' Closing from inside Load means the user never sees an empty form for a comanda that
            ' does not exist.
            Me.Close()
            Exit Sub
        End If


        fComanda.GetSetNumComanda = fNumComanda
        fComanda.GetSetControle = loRs.Fields("Controle")
        fComanda.GetSetTipoEntrega = loRs.Fields("TipoEntrega")
        fComanda.GetSetStatus = loRs.Fields("StatusPedido")
        fComanda.GetSetTelefone = loRs.Fields("Fone")
        ' Removes the trailing space the query leaves, so "Ana " becomes "Ana".
        fComanda.GetSetNome = loRs.Fields("Nome").ToString.Replace(" ", "")
        fComanda.GetSetEndereco = loRs.Fields("Endereco")
        fComanda.GetSetValorTeleEntrega = loRs.Fields("TeleValor")
        fComanda.GetSetOrigemComanda = loRs.Fields("Origem")
        fComanda.GetSetFreteGratis = loRs.Fields("FreteGratis")
        fComanda.GetSetFormaPgto = loRs.Fields("FormaPgto")
        fComanda.GetSetEnviarLinkPix = loRs.Fields("EnviarLinkPix")
        ' Taken after the fields are read, so it holds the status stored in the database, not one
        ' chosen by the user.
        fStatusInicial = fComanda.GetSetStatus

        AtualizarInformacoesTela()

    End Sub

    ''' <summary>
    ''' Called only after a successful update and only when WhatsApp is enabled, so the item lookup
    ''' is skipped when no message will be sent.
    ''' </summary>
    Private Sub BuscaComandaItem()

        Dim lsSql As String = ""
        Dim lsCommandSql As String
        Dim loRs As New CentralCompumate.Net.Recordset
        Dim lsControle As Double
        Dim liQtde As Double
        Dim lcValor As Decimal
        Dim lsProduto As String
        Dim lsObservacao As String
        Dim lcValSomSub As Decimal
        Dim lcValTotalItem As Decimal
        Dim loItens As New List(Of ComandaItem)

        lsCommandSql = "SELECT Comanda.Controle, Comanda.Quantidade, Comanda.ValorUnitario, Produto.Nome FROM comanda 
                LEFT JOIN Produto ON Produto.Codigo = Comanda.Produto
                WHERE Comanda.Comanda = " & fNumComanda
        lsSql = lsCommandSql

        'Executa o service
        loRs.OpenService(lsSql, "Comanda", "GERAL", False, True, 0)

        'Se nao achar nenhuma
        If loRs.EOF Then Exit Sub

        Do While Not loRs.EOF

            ' Runs one extra add-on query per item, while the outer recordset is still open.
            loItens.Add(New ComandaItem With {
                .GetSetControle = loRs.Fields("Controle"),
                .GetSetProduto = loRs.Fields("Nome"),
                .GetSetValor = loRs.Fields("ValorUnitario"),
                .GetSetQuantidade = loRs.Fields("Quantidade"),
                .GetSetAdicionalItem = BuscaComandaItemAdicional(loRs.Fields("Controle"))
            })

            loRs.MoveNext()

        Loop

        ' When there are no rows, the early exit above leaves GetSetItensComanda as it was before.
        fComanda.GetSetItensComanda = loItens

    End Sub

    Private Function BuscaComandaItemAdicional(byControle As Double) As List(Of ComandaItemAdicional)

        Dim lsCommandSql As String
        Dim lsSql As String = ""
        Dim loRs As New CentralCompumate.Net.Recordset
        Dim liQtde As Double
        Dim liQtdeItemAdicional As Integer
        Dim lcValor As Decimal
        Dim lsProduto As String
        Dim lsAdicional As String
        Dim lcValSomSub As Decimal
        Dim lcValTotalItem As Decimal
        Dim lbEhSabor As Boolean
        Dim loAdicionalItens As New List(Of ComandaItemAdicional)

        ' Sorting by Tipo descending puts the rows with the larger Tipo value first. This decides
        ' where the "*Adicionais:" header lands in the item text.
        lsCommandSql = $"SELECT Obs.Nome, Item.Qtde, Item.ValorSomSub, Item.Tipo AS IsSabor FROM ComandaItemObservacao AS Item
                LEFT JOIN TouchObservacao AS Obs ON Obs.Codigo = item.ObservacaoCodigo
                WHERE ControleComanda = {byControle} 
                ORDER BY Item.Tipo DESC "

        lsSql = lsCommandSql
        'Executa o service
        loRs.OpenService(lsSql, "ComandaItemObservacao", "GERAL", False, True, 0)

        'Se nao achar nenhuma
        If loRs.EOF Then Return loAdicionalItens

        Do While Not loRs.EOF

            loAdicionalItens.Add(New ComandaItemAdicional With {
                .GetSetAdicional = loRs.Fields("Nome").ToString,
                .GetSetQuantidade = loRs.Fields("Qtde"),
                .GetSetValor = loRs.Fields("ValorSomSub"),
                .GetSetIsSabor = loRs.Fields("IsSabor")
            })

            loRs.MoveNext()
        Loop

        Return loAdicionalItens

    End Function

    Private Sub AtualizarInformacoesTela()

        ' Hides the option that does not apply: pickup orders never go out for delivery, and
        ' delivery orders never wait for pickup.
        If fComanda.GetSetTipoEntrega = TipoEntrega.Retirada Then
            rBtnSaiuEntrega.Visible = False
        Else
            rBtnAguardandoRetirada.Visible = False
        End If

        Me.Text = "Alterar status - " & fComanda.GetSetTipoEntrega.ToString.ToUpper & " [ Comanda " & fComanda.GetSetNumComanda & " ]"

        ' Checking a button from code does not start an update, because the handlers listen to
        ' MouseClick and not to CheckedChanged.
        Select Case fComanda.GetSetStatus
            Case Status.AguardandoLiberacao : rBtnAguardandoLiberacao.Checked = True
            Case Status.PedidoConfirmado : rBtnConfirmado.Checked = True
            Case Status.EmProducao : rBtnEmProducao.Checked = True
            Case Status.AguardandoRetirada : rBtnAguardandoRetirada.Checked = True
            Case Status.SaiuParaEntrega : rBtnSaiuEntrega.Checked = True
            Case Status.Entregue : rBtnEntregue.Checked = True
        End Select

        AtualizarTamanhoTela()

    End Sub

    Private Sub AtualizarTamanhoTela()

        Dim liTamanhoTela As Double
        Dim liTamanhoGB As Double

        ' Fits the group box to the last button: with Top 150 and Height 20 the box is 175 high
        ' and the form is 225.
        liTamanhoTela = rBtnEntregue.Top + rBtnEntregue.Height + 5
        liTamanhoGB = rBtnConfirmado.Width + rBtnConfirmado.Padding.Left

        gbStatus.Height = CInt(liTamanhoTela)
        Me.Height = gbStatus.Height + 50
        gbStatus.Width = CInt(liTamanhoGB)
        Me.Width = gbStatus.Width + 38

    End Sub

    Private Sub SelecionaStatus()

        ' Leaves the window open, so the user can still pick a different status.
        If fComanda.GetSetStatus = fStatusInicial Then Exit Sub

        Dim lsMSG As String

        If AtualizarStatusComanda() Then
            lsMSG = "Comanda " & fComanda.GetSetNumComanda & " alterado para status " & fComanda.GetSetStatus.ToString
            If glAbrirWhatsAposAlterarStatusDelivery Then
                ' The items must be loaded before AbrirWhatsApp, because the message text and the
                ' product total are built from them.
                BuscaComandaItem()
                AbrirWhatsApp()
            End If

        Else
            lsMSG = "Ocorreu um erro ao tentar alterar o status da comanda " & fComanda.GetSetNumComanda & " para " & CInt(fComanda.GetSetStatus)
        End If

        ' The toast goes on another form's grid because this window closes straight away. It is made
        ' here, so that the form holds no WPF field and loads where WPF is not there.
        MSGToastJanela(pbFormMesaItens.myGrid, New Toast.Toast, lsMSG, CType(0, Toast.Toast.ToastDuration), 36, 650, 120, New System.Windows.Thickness(0, 0, 0, 10))
        ' Reached on success and on failure alike, so a failed update closes the window after
        ' showing only the toast.
        Me.Close()
        Exit Sub

    End Sub

    Private Sub AbrirWhatsApp()

        Dim lsTelefone As String = fComanda.GetSetTelefone

        ' A customer with no usable phone number gets no message, and nothing is reported.
        lsTelefone = glCommander.SoNumeros(lsTelefone, "")
        If lsTelefone = "" Then Exit Sub

        Dim lsMensagem As String = GerarMensagemWhatsApp()
        If lsMensagem = "" Then Exit Sub

        ' Adds the 55 country code in front of the local number, with the already-encoded message
        ' as the text query value.
        Dim lsUrl = "https://wa.me//55" & lsTelefone & "?text=" & lsMensagem
        Dim liRetorno As Integer

        Try

            Process.Start(lsUrl)

        Catch ex As Exception
            ' A failure to launch the link is only logged; the status change has already been
            ' saved.
            glCommander.GravarLog("Enviando ao tentar abrir WhatsApp (" & lsUrl & ") erro (" & ex.Message & ")", True, "", "")
        End Try

    End Sub

    Private Function GerarMensagemWhatsApp() As String

        Dim lsCommandSql As String
        Dim lsMensagem As String
        Dim lsNomeCliente As String = "Olá"

        If fComanda.GetSetNome <> "" Then
            lsNomeCliente &= $", {fComanda.GetSetNome}!"
        End If

        ' With the name "Ana" the message starts "Olá, Ana!" followed by a blank line; with no
        ' name it starts with just "Olá".
        lsMensagem = lsNomeCliente & fQuebrarLinhaWhatsApp & fQuebrarLinhaWhatsApp
        lsMensagem &= "Gostaríamos de informar que seu pedido [" & fComanda.GetSetNumComanda & "] "

        Select Case fComanda.GetSetStatus

            Case Status.PedidoConfirmado : lsMensagem &= "*acabou de ser confirmado!*"
            Case Status.EmProducao : lsMensagem &= "*está sendo preparado!*"
            Case Status.AguardandoRetirada : lsMensagem &= "*está aguardando sua retirada!*"
            Case Status.SaiuParaEntrega : lsMensagem &= "*acabou de sair para a entrega!*"
            ' AguardandoLiberacao and Entregue produce no message, and the empty result makes
            ' AbrirWhatsApp stop before opening anything.
            Case Else : Return ""

        End Select

        lsMensagem &= fQuebrarLinhaWhatsApp & fQuebrarLinhaWhatsApp
        ' Also stores the product total in GetSetValor, so this call must come before the "Total
        ' produtos" check below.
        lsMensagem &= GerarItensMensagemWhatsApp() & fQuebrarLinhaWhatsApp

        If fComanda.GetSetFormaPgto <> "" Then
            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp
            lsMensagem &= $"*Forma de Pgto: {fComanda.GetSetFormaPgto}*" & fQuebrarLinhaWhatsApp
        End If

        If fComanda.GetSetEnviarLinkPix And glChavePixEnvioMensagemWhats <> "" Then
            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp
            lsMensagem &= $"Caso ainda não tenha feito o pagamento, nosso PIX é: {glChavePixEnvioMensagemWhats}" & fQuebrarLinhaWhatsApp
        End If

        If fComanda.GetSetValor > 0 Then
            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp
            lsMensagem &= $"*Total produtos: R$ {Format(fComanda.GetSetValor, "###,###,##0.00")}*" & fQuebrarLinhaWhatsApp
            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp
        End If

        If fComanda.GetSetTipoEntrega = TipoEntrega.Entrega Then

            ' Shipping is shown as free when the option's value is 0 or when the comanda is
            ' flagged with free shipping. In either case nothing is added to the total.
            If fComanda.GetSetValorTeleEntrega = 0 Or fComanda.GetSetFreteGratis Then
                lsMensagem &= $"*Tele entrega: R$ 0,00 (GRÁTIS)*" & fQuebrarLinhaWhatsApp
            Else
                ' Changes the stored value itself: products 26,00 plus delivery 7,00 makes the
                ' TOTAL line show 33,00.
                fComanda.GetSetValor += fComanda.GetSetValorTeleEntrega
                lsMensagem &= $"*Tele entrega: R$ {Format(fComanda.GetSetValorTeleEntrega, "###,###,##0.00")}*" & fQuebrarLinhaWhatsApp
            End If

            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp
            lsMensagem &= $"*TOTAL: R$ {Format(fComanda.GetSetValor, "###,###,##0.00")}*" & fQuebrarLinhaWhatsApp
            lsMensagem &= StrDup(16, "–") & fQuebrarLinhaWhatsApp

        End If

        If fComanda.GetSetTipoEntrega = TipoEntrega.Entrega Then
            lsMensagem &= fQuebrarLinhaWhatsApp & $"Local de entrega: {fComanda.GetSetEndereco}" & fQuebrarLinhaWhatsApp
        End If

        If fComanda.GetSetOrigemComanda = OrigemComanda.Delivery Then
            If glDeliveryLinkSite <> "" Then
                lsMensagem &= fQuebrarLinhaWhatsApp & $"Acompanhe seu pedido pelo link: {glDeliveryLinkSite}Pedidos/ListarPedidos/ "
            End If
        End If

        ' Encodes the whole text once at the end, so line breaks, accented letters and symbols
        ' survive the URL.
        Return Uri.EscapeDataString(lsMensagem)

    End Function
    Private Function GerarItensMensagemWhatsApp() As String

        Dim lsMensagem As String = ""
        Dim lcValTotalComanda As Decimal = 0
        Dim liCont As Integer = 1
        Dim lsItem As String = ""

        ' With no items, GetSetValor is not recalculated, and the product total line depends on
        ' whatever value it already held.
        If fComanda.GetSetItensComanda.Count = 0 Then Return ""

        lsMensagem &= "Resumo dos Itens: " & fQuebrarLinhaWhatsApp & fQuebrarLinhaWhatsApp

        For Each loItem As ComandaItem In fComanda.GetSetItensComanda

            Dim lbPrimeiraPassadaItemAdicional As Boolean = True
            ' Sets the indent to the width of the quantity text plus 4: a quantity of 2 gives 5
            ' spaces, and 1.5 gives 7.
            Dim liLenItemAdicional As Integer = Len(loItem.GetSetQuantidade.ToString) + 4

            ' Puts a separator between items but not before the first one; liCont only tracks
            ' whether this is the first pass.
            If liCont <> 1 Then lsMensagem &= StrDup(26, "–") & fQuebrarLinhaWhatsApp

            liCont += 1

            lsMensagem &= " • " & loItem.GetSetQuantidade & " x " & loItem.GetSetProduto

            If loItem.GetSetValor > 0 Then
                lcValTotalComanda += (loItem.GetSetValor * loItem.GetSetQuantidade)
                lsMensagem &= $" (R$ {Format(loItem.GetSetValor, "###,###,##0.00")}"
                If loItem.GetSetQuantidade > 1 Then lsMensagem &= " cada"
                lsMensagem &= ")"
            End If

            lsMensagem &= fQuebrarLinhaWhatsApp

            If loItem.GetSetAdicionalItem.Count = 0 Then Continue For

            ' Loop pelos adicionais
            For Each loAdicionalItem As ComandaItemAdicional In loItem.GetSetAdicionalItem

                Dim lsItemAdicional As String = ""

                'Se a linha do item adicional não for um sabor, ou for e a flag primeira passada estiver true, 
                'entra no if para apresentar a list dos Adicionais do item
                If Not loAdicionalItem.GetSetIsSabor And lbPrimeiraPassadaItemAdicional Then
                    lsItemAdicional &= StrDup(liLenItemAdicional, " ") & "*Adicionais: " & fQuebrarLinhaWhatsApp
                    ' After the header the indent doubles (5 becomes 10), so the plain add-ons sit
                    ' under "*Adicionais:". The header is written only once per item.
                    liLenItemAdicional *= 2
                    lbPrimeiraPassadaItemAdicional = False
                End If

                'Apresenta a qtde de espaços após o bullet point para organizar a impressão do adicional
                lsItemAdicional &= StrDup(liLenItemAdicional, " ")

                'Se for sabor, já apresenta a Qtde do sabor antes do Nome.
                If loAdicionalItem.GetSetIsSabor Then lsItemAdicional &= loAdicionalItem.GetSetQuantidade & " x "

                'Apresenta o nome
                lsItemAdicional &= loAdicionalItem.GetSetAdicional

                If loAdicionalItem.GetSetValor > 0 Then
                    ' An add-on's value counts once for each unit of the item: item 2 x 10,00 with
                    ' one add-on at 3,00 adds 20 + 3×1×2 = 26.
                    lcValTotalComanda += (loAdicionalItem.GetSetValor * loAdicionalItem.GetSetQuantidade * loItem.GetSetQuantidade)
                    lsItemAdicional &= $" (R$ {Format(loAdicionalItem.GetSetValor, "###,###,##0.00")}"
                    If loAdicionalItem.GetSetQuantidade > 1 Then lsItemAdicional &= " cada"
                    lsItemAdicional &= ")"
                End If

                lsMensagem &= lsItemAdicional & fQuebrarLinhaWhatsApp

            Next

        Next

        ' Becomes the product total that GerarMensagemWhatsApp shows and to which it then adds the
        ' delivery fee.
        fComanda.GetSetValor = lcValTotalComanda

        Return lsMensagem

    End Function

    Private Function AtualizarStatusComanda() As Boolean

        Dim lsCommandSql As String
        Dim lbExecutouComando As Boolean = True

        ' Updates by Controle, the key read in BuscaComanda, in the table that matches the type
        ' that actually found the row.
        If fTipoComanda = TipoComanda.TeleEntrega Then
            lsCommandSql = "UPDATE ComandaTeleEntrega SET StatusPedido = " & CInt(fComanda.GetSetStatus) & " WHERE Controle = " & fComanda.GetSetControle
        Else
            lsCommandSql = "UPDATE ComandaVemBuscar SET StatusPedido = " & CInt(fComanda.GetSetStatus) & " WHERE Controle = " & fComanda.GetSetControle
        End If

        If Not ExecuteService(lsCommandSql, "GERAL", Guid.NewGuid, False, True) Then
            lbExecutouComando = False 'Ocorreu erro ao tentar executar comando
        End If

        Return lbExecutouComando

    End Function

    Private Sub FrmStatusEntrega_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyValue = Keys.Escape Then

            Me.Close()

        Else

        End If

    End Sub

    ''' <summary>
    ''' Each button handler only sets the status and hands over to SelecionaStatus, which decides
    ''' whether anything is written.
    ''' </summary>
    Private Sub rBtnAguardandoLiberacao_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnAguardandoLiberacao.MouseClick

        fComanda.GetSetStatus = Status.AguardandoLiberacao
        SelecionaStatus()

    End Sub

    Private Sub rBtnConfirmado_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnConfirmado.MouseClick

        fComanda.GetSetStatus = Status.PedidoConfirmado
        SelecionaStatus()

    End Sub

    Private Sub rBtnEmProducao_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnEmProducao.MouseClick

        fComanda.GetSetStatus = Status.EmProducao
        SelecionaStatus()

    End Sub

    Private Sub rBtnAguardandoRetirada_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnAguardandoRetirada.MouseClick

        fComanda.GetSetStatus = Status.AguardandoRetirada
        SelecionaStatus()

    End Sub

    Private Sub rBtnSaiuEntrega_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnSaiuEntrega.MouseClick

        fComanda.GetSetStatus = Status.SaiuParaEntrega
        SelecionaStatus()

    End Sub

    Private Sub rBtnEntregue_MouseClick(sender As Object, e As MouseEventArgs) Handles rBtnEntregue.MouseClick

        fComanda.GetSetStatus = Status.Entregue
        SelecionaStatus()

    End Sub

End Class
