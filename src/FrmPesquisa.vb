''' <summary>
''' The list of a search list (Pesquisa.MontaListaSQL): the rows of its SQL, filtered by the text
''' searched; the code (first column) of the row chosen goes into the Pesquisa's glCodigo.
''' </summary>
Public Class FrmPesquisa
    Public pbPesquisa As Pesquisa
    Private fPesquisaComando As FrmPesquisaComando

    ''' <summary>
    ''' Fills the grid with the list's rows (those whose glPesquisarPor matches Text1, when Text1 has
    ''' text), its columns titled and sized as the list says.
    ''' </summary>
    Public Sub CarregaGrid()
        Dim lRs As New Recordset
        Dim lWhere As String = pbPesquisa.glSql2
        Dim lCasas As String

        Me.Text = pbPesquisa.wsCaption
        If Trim(Text1.Text) <> "" And pbPesquisa.glPesquisarPor <> "" Then
            lWhere = If(lWhere = "", " WHERE ", lWhere & " AND ") & pbPesquisa.glPesquisarPor
            ' With the like setting the field holds the text typed, without it the field starts with it.
            lWhere = lWhere & " LIKE " & ValorSQL(If(pbPesquisa.glLike, "%", "") & Trim(Text1.Text) & "%", Recordset.TP.Texto)
        End If

        OpenService(lRs, pbPesquisa.mSelect & lWhere & pbPesquisa.glSql3, "Pesquisa", "GERAL", True, True, 0)
        If grdLista.Columns.Count = 0 Then
            For lIndice As Integer = 0 To UBound(pbPesquisa.wsColField)
                If pbPesquisa.wsColField(lIndice) <> "" Then
                    Dim lColuna As New DataGridViewTextBoxColumn With {.DataPropertyName = pbPesquisa.wsColField(lIndice), .HeaderText = pbPesquisa.wsColHead(lIndice)}
                    ' A leading digit is the number of decimals of a number column.
                    lCasas = Strings.Left(pbPesquisa.wsColHead(lIndice), 1)
                    If IsNumeric(lCasas) Then
                        lColuna.HeaderText = Mid(pbPesquisa.wsColHead(lIndice), 2)
                        lColuna.DefaultCellStyle.Format = "N" & lCasas
                    End If
                    If Val(pbPesquisa.wsColLargura(lIndice)) > 0 Then lColuna.Width = Val(pbPesquisa.wsColLargura(lIndice))
                    grdLista.Columns.Add(lColuna)
                End If
            Next
        End If
        grdLista.DataSource = lRs.DataTable
    End Sub

    ''' <summary>
    ''' Searches the text of Text1 (or of the command bar open, FrmPesquisaComando); True when rows
    ''' were found.
    ''' </summary>
    Public Function ExecutaComando() As Boolean
        If fPesquisaComando IsNot Nothing AndAlso fPesquisaComando.Visible Then Text1.Text = fPesquisaComando.txtProcura.Text
        CarregaGrid()
        Return grdLista.Rows.Count > 0
    End Function

    ''' <summary>The code of the row chosen goes into the Pesquisa; the list closes.</summary>
    Private Sub EscolheLinha()
        If grdLista.CurrentRow Is Nothing Then Exit Sub

        pbPesquisa.glCodigo = glCommander.ValNull(grdLista.CurrentRow.Cells(0).Value, "")
        Close()
    End Sub

    ''' <summary>The touch entry of the search: the command bar with the on-screen keyboard.</summary>
    Private Sub CmdProcurar_Click(sender As Object, e As EventArgs) Handles cmdProcurar.Click
        fPesquisaComando = New FrmPesquisaComando
        fPesquisaComando.txtProcura.Text = Text1.Text
        fPesquisaComando.Show(Me)
        fPesquisaComando.AbrirTecladoVirtual()
    End Sub

    Private Sub Text1_KeyDown(sender As Object, e As KeyEventArgs) Handles Text1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If ExecutaComando() Then grdLista.Focus()
        End If
    End Sub

    Private Sub GrdLista_KeyDown(sender As Object, e As KeyEventArgs) Handles grdLista.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            EscolheLinha()
        End If
    End Sub

    Private Sub GrdLista_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdLista.CellDoubleClick
        If e.RowIndex >= 0 Then EscolheLinha()
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        EscolheLinha()
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As EventArgs) Handles cmdFechar.Click
        Close()
    End Sub

End Class
