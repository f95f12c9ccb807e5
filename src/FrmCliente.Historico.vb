' Supports the customer form's lookup, address and order-history features. A typed CPF or CNPJ is
' looked up, and when no customer matches the form switches to a new record with the formatted
' document filled in. The grid lists items from the customer's latest orders, found through both
' ComandaTeleEntrega and ComandaVemBuscar and priced at the current list price. The address
' buttons keep cmbEndereco, cmbEnderecoEntrega and cmbEnderecoEntregaCODIGO at the same index, so
' the visible entry maps to its address code. txtComanda holds how many recent orders AtualizaGrid
' loads, and txtCodigo supplies the customer code used in the SQL.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.DataGridView
Imports TouchTerminalVenda.PlugNotas.NFSE
Imports CentralCompumate.Net

Partial Class FrmCliente
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only acts when txtCodigo holds 11 or 14 characters, and punctuates them before searching.
    ''' For example "12345678901" becomes "123.456.789-01", and "12345678000190" becomes
    ''' "12.345.678/0001-90" (Left 2, Mid 3,3, Mid 6,3, Mid 9,4, Mid 13,2).
    ''' </summary>
    Private Sub ProcuraDocumento(ByRef byNovo As Boolean)
        Dim rs As New Recordset
        Dim Dado As String
        Dim DadoFormatado As String
        ' Reset first, so the caller sees True only when the lookup below finds nothing; any other
        ' length returns False without a query.
        byNovo = False
        If Len(txtCodigo.Text) = 11 Or Len(txtCodigo.Text) = 14 Then
            Dado = txtCodigo.Text
            If Len(txtCodigo.Text) = 11 Then
                DadoFormatado = Microsoft.VisualBasic.Left(Dado, 3) & "." & Mid(Dado, 4, 3) & "." & Mid(Dado, 7, 3) & "-" & Microsoft.VisualBasic.Right(Dado, 2)
            Else
                DadoFormatado = Microsoft.VisualBasic.Left(Dado, 2) & "." & Mid(Dado, 3, 3) & "." & Mid(Dado, 6, 3) & "/" & Mid(Dado, 9, 4) & "-" & Mid(Dado, 13, 2)
            End If

            ' Compares against the punctuated text, so a match needs Forcli.Documento stored in
            ' that same format; single quotes are doubled before splicing.
            rs.OpenService("SELECT * FROM Forcli WHERE Documento = '" & Replace(DadoFormatado, "'", "''") & "'", "ForCli", "GERAL", False, True, 0)
            If Not rs.EOF Then
                ' On a match the typed document is replaced by the customer's code, taken from the
                ' first row returned.
                txtCodigo.Text = rs.Fields("Codigo")
            Else
                byNovo = True
                ' The F2 handling runs before the type and document are set, so the values written
                ' below come after whatever it does.
                ProcessaEvento(Keys.F2)
                ' An 11-digit document selects index 1 and a 14-digit one index 0, and exactly one
                ' of the two tests can hold.
                If Len(glCommander.SoNumeros(DadoFormatado, "")) = 11 Then
                    cmbTipoDocumento.SelectedIndex = 1
                End If
                If Len(glCommander.SoNumeros(DadoFormatado, "")) = 14 Then
                    cmbTipoDocumento.SelectedIndex = 0
                End If
                ' Called after the index change so the mask matches the chosen type; it empties
                ' txtDocumento, which is why the document is assigned only afterwards.
                Call VerificaDocumento()
                txtDocumento.Text = DadoFormatado
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives txtDocumento the mask of the document type chosen in cmbTipoDocumento (1 CNPJ,
    ''' 2 CPF) and empties it. It also runs when the type changes.
    ''' </summary>
    Private Sub VerificaDocumento()
        ' Only the first character of the combo text decides; empty text or any other prefix
        ' removes the mask.
        Select Case Strings.Left(cmbTipoDocumento.Text, 1)
            Case "1"
                txtDocumento.Mascara = "__.___.___/____-__"
            Case "2"
                txtDocumento.Mascara = "___.___.___-__"
            Case Else
                txtDocumento.Mascara = ""
        End Select
        txtDocumento.SetaPadrao()
    End Sub

    ''' <summary>
    ''' The name is required in every case, while the six address fields switch together: any text
    ''' in txtEndereco makes all of them required, and a blank one clears all of them.
    ''' </summary>
    Private Sub SetaCamposObrigatorios()
        txtNome.Obrigatorio = True
        If txtEndereco.Text <> "" Then
            txtCEP.Obrigatorio = True
            txtCidade.Obrigatorio = True
            txtUF.Obrigatorio = True
            txtPais.Obrigatorio = True
            txtEndereco.Obrigatorio = True
            txtBairro.Obrigatorio = True
        Else
            txtCEP.Obrigatorio = False
            txtCidade.Obrigatorio = False
            txtUF.Obrigatorio = False
            txtPais.Obrigatorio = False
            txtEndereco.Obrigatorio = False
            txtBairro.Obrigatorio = False
        End If
    End Sub

    ''' <summary>
    ''' Columns are declared by hand with AutoGenerateColumns off, so fields the query returns
    ''' without a matching column, such as Comanda and ValorUnitario, are not shown; the query
    ''' returns no Selecao field.
    ''' </summary>
    Private Sub MontaGrid()
        Dim lColumn As New DataGridViewCheckBoxColumn

        grd.RowsDefaultCellStyle.BackColor = Color.White
        grd.AlternatingRowsDefaultCellStyle.BackColor = Color.LightSteelBlue
        grd.ForeColor = Color.Black
        grd.GridColor = Color.White
        grd.AutoGenerateColumns = False
        grd.AllowUserToAddRows = False
        grd.AllowUserToDeleteRows = False
        grd.AllowUserToResizeRows = False
        grd.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        grd.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grd.TopLeftHeaderCell.Style.ForeColor = Color.Transparent
        grd.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grd.RowHeadersVisible = False
        grd.MultiSelect = False
        grd.DefaultCellStyle.WrapMode = DataGridViewTriState.True

        ' Clearing first lets the method run again without duplicating columns.
        grd.Columns.Clear()

        ' -----------------------------------------------------------
        ' Coluna Selecao
        ' -----------------------------------------------------------
        With lColumn
            .DataPropertyName = "Selecao"
            .HeaderText = ""
            .Name = "Selecao"
            .Width = 25
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With
        ' Added first, so Selecao is column index 0, the index the header-click handler checks.
        grd.Columns.Add(lColumn)

        ' -----------------------------------------------------------
        ' Coluna Controle
        ' -----------------------------------------------------------
        grd.Columns.Add("Controle", "Controle")
        With grd.Columns("Controle")
            .ReadOnly = True
            .DataPropertyName = "Controle"
            .Width = 60
            .Visible = False
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End With

        ' ------------------------------------------------------------------------
        ' Coluna Data
        ' ------------------------------------------------------------------------
        grd.Columns.Add("Data", "Data")
        With grd.Columns("Data")
            .ReadOnly = True
            .DataPropertyName = "Data"
            .Width = 100
            .Visible = True
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With

        ' -----------------------------------------------------------
        ' Coluna Produto
        ' -----------------------------------------------------------
        grd.Columns.Add("Produto", "Produto")
        With grd.Columns("Produto")
            .ReadOnly = True
            .DataPropertyName = "Produto"
            .Width = 60
            .Visible = True
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End With

        ' -----------------------------------------------------------
        ' Coluna Nome
        ' -----------------------------------------------------------
        grd.Columns.Add("ProdutoNome", "Descrição")
        With grd.Columns("ProdutoNome")
            .ReadOnly = True
            .DataPropertyName = "ProdutoNome"
            .Width = 300
            .Visible = True
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        grd.Columns.Add("Quantidade", "Qtde")
        With grd.Columns("Quantidade")
            ' Apart from the checkbox column, Quantidade is the only column left editable.
            .ReadOnly = False
            .DataPropertyName = "Quantidade"
            .Width = 40
            .Visible = True
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' Shows up to four decimals with no trailing zeros, so 2.25 displays as 2.25 and 3 as
            ' 3.
            .DefaultCellStyle.Format = "###,###,##0.####"
        End With

        grd.Columns.Add("ValorTotal", "Valor Atual")
        With grd.Columns("ValorTotal")
            .ReadOnly = True
            .DataPropertyName = "ValorTotal"
            .Width = 70
            .Visible = True
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Format = "###,###,##0.00"
        End With

        ' ------------------------------------------------------------------------
        ' Coluna ExPrecoVenda
        ' ------------------------------------------------------------------------
        grd.Columns.Add("ExPrecoVenda", "ExPrecoVenda")
        With grd.Columns("ExPrecoVenda")
            .ReadOnly = True
            .DataPropertyName = "ExPrecoVenda"
            .Width = 70
            .Visible = False
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.Format = "###,###,##0.00"
        End With

        grd.Columns.Add("BalancaTipo", "BalancaTipo")
        With grd.Columns("BalancaTipo")
            .ReadOnly = True
            .DataPropertyName = "BalancaTipo"
            .Width = 230
            .Visible = False
            .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        ' "[X]" is the starting header state; Grd_ColumnHeaderMouseClick reads this text to choose
        ' whether the next click checks or clears every row.
        grd.Columns("Selecao").HeaderText = "[X]"
        grd.Columns("Selecao").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

    End Sub

    ''' <summary>
    ''' Builds one SQL statement listing the items of the customer's most recent orders, limited by
    ''' byUltimasComandas, and binds the result to grd.
    ''' </summary>
    Sub AtualizaGrid(Optional ByVal byUltimasComandas As String = "1")
        Dim rs As New Recordset
        Dim rsComandas As New Recordset
        Dim SQL As String = ""
        Dim codigoCliente As String = CodigoClienteSQL()
        ' The round trip through CInt turns the value into a plain integer string before it goes
        ' into TOP(...); text that is not numeric raises a conversion error here.
        byUltimasComandas = CInt(byUltimasComandas).ToString()


        SQL = "Select ComandaHistorico.Controle, Comanda, ComandaHistorico.Produto, "
        If glUtilizarTabelaListaPrecoProcessada Then
            ' The text from Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente is prepended
            ' ahead of the SELECT.
            SQL = Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente() & SQL
        End If

        ' Writes the shared glSQL2 field with an expression that joins the names of the item's
        ' observations with ", ". STUFF(...,1,2,'') removes the leading separator, and ISNULL
        ' turns an item without observations into ''.
        glSQL2 = "isnull((select stuff((select ', ' + touchObservacao.Nome " +
                "from ComandaHistorico C " +
                "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = ComandaHistorico.Controle " +
                "left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo " +
                "where C.Controle = ComandaHistorico.Controle " +
                "for xml path ('') ), 1, 2, '')), '') "
        ' With no observations the plain product name is shown; otherwise the list follows in
        ' parentheses, giving "Nome (obs1, obs2)".
        SQL += "case " & glSQL2 & " when '' then Nome else Nome + ' (' + " & glSQL2 & " + ')' End as ProdutoNome, Quantidade, ValorUnitario, "
        ' ValorTotal is Quantidade times the current list price plus Quantidade times the sum of
        ' ValorSomSub×Qtde over the observations. For example, Quantidade 2, Preco 10.00 and one
        ' observation of 1.50×1 give 2×1.50 + 2×10.00 = 23.00. Data is reformatted from styles 103
        ' and 108 into "dd/mm/yy hh:mi".
        SQL += "((ISNULL(SUM(Isnull(ComandaItemObservacao.ValorSomSub, 0) * Isnull(ComandaItemObservacao.Qtde, 0)),0) * Quantidade) + (quantidade * TLP.Preco)) as ValorTotal, " &
               "TLP.Preco as ExPrecoVenda, " &
               "BalancaTipo " &
               ", Left(CONVERT(varchar, Data, 103), 6) + Right(CONVERT(varchar, Data, 103), 2) + ' ' + Left(CONVERT(varchar, Data, 108), 5) AS Data " &
               "From ComandaHistorico " &
               "Inner Join Produto on Produto.Codigo = ComandaHistorico.Produto "

        If glUtilizarTabelaListaPrecoProcessada Then
            ' Prices come from ComandaListaPreco rows for the current operator and price list;
            ' because this is an INNER JOIN, items whose product and unit have no price row drop
            ' out.
            SQL += "INNER JOIN ComandaListaPreco TLP on " &
                   "TLP.Operador = " & glUsuario & " and " &
                   "TLP.Lista = " & glListaPreco & " and " &
                   "TLP.Produto = Produto.Codigo and " &
                   "TLP.Un = Produto.Unidade "
        Else
            ' Otherwise the TabelaListaPreco function is queried for the price list and today's
            ' date as yyyy-MM-dd. The INNER JOIN likewise drops products without a price.
            SQL += "INNER JOIN TabelaListaPreco (" & glListaPreco & ", '" & Now().ToString("yyyy-MM-dd") & "', 0, 0) TLP on " &
                   "TLP.Produto = Produto.Codigo and " &
                   "TLP.Un = Produto.Unidade "
        End If

        ' The observation rows joined here are what the SUM in ValorTotal adds up, which is why
        ' the query ends with a GROUP BY on every plain column.
        SQL += "Left Join ComandaItemObservacao on ComandaItemObservacao.ControleComanda = ComandaHistorico.Controle "

        ' Each branch takes up to N distinct order/date pairs for rows whose Cliente equals the
        ' code or whose Nome equals txtNome, newest first. UNION ALL merges the two branches and
        ' the outer TOP keeps the N newest, so N=3 gathers up to six rows and keeps three.
        SQL += "Where Comanda in "
        SQL += "( "
        SQL += "Select TOP(" & byUltimasComandas & ") Comanda From ( "
        SQL += "Select Comanda, Data From (Select distinct top(" & byUltimasComandas & ") CTE.ComandaTeleEntrega as Comanda, CH.Data "
        SQL += "from ComandaTeleEntrega CTE "
        SQL += "Inner Join ComandaHistorico CH on CH.Comanda = CTE.ComandaTeleEntrega "
        SQL += "Left Join Forcli on (Forcli.Codigo = CH.Cliente or (Forcli.Nome = CTE.Nome and CTE.Cliente = 0) or (Forcli.RazaoSocial= CTE.Nome and CTE.Cliente = 0)) "
        SQL += "Where (CTE.Cliente = " & codigoCliente & " or CTE.Nome = '" & Replace(txtNome.Text, "'", "''") & "') "
        SQL += "Order By CH.Data desc) TE "
        SQL += "UNION ALL "
        SQL += "Select Comanda, Data From (Select distinct top(" & byUltimasComandas & ") CVB.ComandaVemBuscar as Comanda, CH.Data "
        SQL += "from ComandaVemBuscar CVB "
        SQL += "Inner Join ComandaHistorico CH on CH.Comanda = CVB.ComandaVemBuscar "
        SQL += "Left Join Forcli on (Forcli.Codigo = CH.Cliente or (Forcli.Nome = CVB.Nome and CVB.Cliente = 0) or (Forcli.RazaoSocial= CVB.Nome and CVB.Cliente = 0)) "
        SQL += "where (CVB.Cliente = " & codigoCliente & " or CVB.Nome = '" & Replace(txtNome.Text, "'", "''") & "') "
        SQL += "Order By CH.Data desc) VB "
        SQL += ") TT "
        SQL += "Order by TT.Data desc "
        SQL += ") "
        SQL += "Group By ComandaHistorico.Produto, Produto.Nome, ComandaHistorico.Quantidade, ComandaHistorico.ValorUnitario, ComandaHistorico.Comanda, ComandaHistorico.Controle, "
        SQL += "TLP.Preco, "
        SQL += "BalancaTipo, Data "
        SQL += "ORDER BY ComandaHistorico.Data DESC "

        ' The result is requested from the "Comanda" service under "GERAL", the same call shape
        ' ProcuraDocumento uses.
        rs.OpenService(SQL, "Comanda", "GERAL", False, True, 0)

        ' DataTable.Copy gives the grid its own table, so its DefaultView is not tied to the
        ' recordset's table.
        grd.DataSource = rs.DataTable.Copy.DefaultView

        ' No cell is left current after rebinding, so no row starts highlighted.
        grd.CurrentCell = Nothing

    End Sub

    ''' <summary>
    ''' Returns the digits of txtCodigo; callers splice them unquoted into numeric comparisons in
    ''' AtualizaGrid and in the address delete.
    ''' </summary>
    Private Function CodigoClienteSQL() As String
        Return glCommander.SoNumeros(txtCodigo.Text, "")
    End Function

    Private Sub Grd_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)

    End Sub

    ''' <summary>
    ''' A header click on column 0 toggles every checkbox. With "[X]" showing, all rows are checked
    ''' and the header becomes "[  ]"; otherwise all rows are cleared and "[X]" returns.
    ''' </summary>
    Private Sub Grd_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim vLinha As Integer

        ' A negative RowIndex limits this to header clicks, and column 0 is the Selecao column
        ' added first in MontaGrid.
        If e.RowIndex < 0 And e.ColumnIndex = 0 Then
            If grd.Columns("Selecao").HeaderText = "[X]" Then
                grd.Columns("Selecao").HeaderText = "[  ]"
                For Each vRow As Object In grd.Rows
                    vRow.Cells(0).Value = True
                Next
            Else
                grd.Columns("Selecao").HeaderText = "[X]"
                For vLinha = 0 To grd.RowCount - 1
                    grd.Rows(vLinha).Cells("Selecao").Value = False
                Next
            End If
            grd.CurrentCell = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Keeps the three address combos at the same index, so the code at that index in
    ''' cmbEnderecoEntregaCODIGO belongs to the address shown.
    ''' </summary>
    Private Sub CmbEndereco_SelectedIndexChanged(sender As Object, e As EventArgs)
        cmbEnderecoEntrega.SelectedIndex = cmbEndereco.SelectedIndex
        cmbEnderecoEntregaCODIGO.SelectedIndex = cmbEndereco.SelectedIndex
    End Sub

    ''' <summary>
    ''' Opens FrmEndereco as a dialog in "N" mode with the current document, customer code, CEP and
    ''' phone, then reloads the data and selects the last item of the list.
    ''' </summary>
    Private Sub CmdAdicionarEndereco_Click(sender As Object, e As EventArgs)
        Dim lFrmEndereco As New FrmEndereco

        lFrmEndereco.pbDocumento = txtDocumento.Text
        ' The first character of the document-type text must be a digit, or CInt fails before the
        ' dialog opens.
        lFrmEndereco.pbTipoDocumento = CInt(Microsoft.VisualBasic.Left(cmbTipoDocumento.Text, 1))
        lFrmEndereco.pbForcliCodigo = txtCodigo.Text
        lFrmEndereco.pbTipo = "N"
        lFrmEndereco.pbCep = txtCEP.Text
        lFrmEndereco.pbFone = txtFone.Text

        lFrmEndereco.ShowDialog()

        MostraDados()
        cmbEndereco.SelectedIndex = cmbEndereco.Items.Count - 1
        cmbEndereco.Focus()
    End Sub

    ''' <summary>
    ''' Checks permission, refuses index 0 (the main address) and asks for confirmation before
    ''' deleting.
    ''' </summary>
    Private Sub CmdExcluir_Click(sender As Object, e As EventArgs)
        If Not OperadorPodeExcluirItem() Then
            ExibeMensagem("Não permitido! " & vbNewLine & "Operador Não tem Permissão para excluir!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If
        If cmbEnderecoEntregaCODIGO.SelectedIndex = 0 Then
            ExibeMensagem("Não permitido excluir endereço principal!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If
        Dim Resp As Boolean
        Resp = ExibeMensagem("Excluir " & cmbEndereco.Items(cmbEndereco.SelectedIndex) & "?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
        If Resp = True Then
            ' The delete matches both the address code and the customer code, so only an address
            ' belonging to this customer is removed.
            Service.ExecuteService("Delete FROM ENDERECO WHERE CODIGO = " & cmbEnderecoEntregaCODIGO.Items(cmbEnderecoEntregaCODIGO.SelectedIndex) & " AND FORCLI = " & CodigoClienteSQL(), "GERAL", Guid.NewGuid(), False, True)
            MostraDados()
            ' After the reload, the last entry in the list is selected.
            cmbEndereco.SelectedIndex = cmbEndereco.Items.Count - 1
        End If
        cmbEndereco.Focus()
    End Sub

    ''' <summary>
    ''' Index 0 is refused because the main address is edited through the form's own fields.
    ''' </summary>
    Private Sub CmdAlterar_Click(sender As Object, e As EventArgs)
        If cmbEnderecoEntregaCODIGO.SelectedIndex = 0 Then
            ExibeMensagem("Altere o endereço principal utilizando os campos abaixo!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Critical)
            Exit Sub
        End If
        ' Saved before the reload so the same entry can be selected again after MostraDados
        ' rebuilds the list.
        Dim idx As Integer = cmbEndereco.SelectedIndex
        Dim lFrmEndereco As New FrmEndereco
        lFrmEndereco.pbDocumento = txtDocumento.Text
        lFrmEndereco.pbTipoDocumento = CInt(Microsoft.VisualBasic.Left(cmbTipoDocumento.Text, 1))
        lFrmEndereco.pbForcliCodigo = txtCodigo.Text
        ' "A" mode also passes the selected address code so the dialog works on that record.
        lFrmEndereco.pbTipo = "A"
        lFrmEndereco.pbCep = txtCEP.Text
        lFrmEndereco.pbFone = txtFone.Text
        lFrmEndereco.pbCodigoEndereco = cmbEnderecoEntregaCODIGO.Items(cmbEnderecoEntregaCODIGO.SelectedIndex)

        lFrmEndereco.ShowDialog()

        MostraDados()
        cmbEndereco.SelectedIndex = idx
        cmbEndereco.Focus()
    End Sub

    ''' <summary>
    ''' The count runs from 1 to 99: each button stops at its exact boundary text and otherwise
    ''' steps by one, then reloads the grid. For example "3" becomes "2" and the two newest orders
    ''' are shown.
    ''' </summary>
    Private Sub CmdMenosComanda_Click(sender As Object, e As EventArgs)
        If txtComanda.Text = "1" Then Exit Sub
        txtComanda.Text = (CInt(txtComanda.Text) - 1)
        AtualizaGrid(txtComanda.Text)
    End Sub

    Private Sub CmdMaisComanda_Click(sender As Object, e As EventArgs)
        ' "99" is the upper boundary; below it the count rises by one and AtualizaGrid loads that
        ' many orders.
        If txtComanda.Text = "99" Then Exit Sub
        txtComanda.Text = (CInt(txtComanda.Text) + 1)
        AtualizaGrid(txtComanda.Text)
    End Sub

End Class
