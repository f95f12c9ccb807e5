''' <summary>
''' The product search of the sales screen (key P): the products whose name holds what is typed,
''' with their price; the one chosen goes into the comanda open there, in the quantity of its keypad.
''' </summary>
Public Class FrmVendaPesquisa

    ''' <summary>The search is made for touch: it opens the on-screen keyboard.</summary>
    Private Sub FrmVendaPesquisa_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
        Process.Start("osk.exe")
        On Error GoTo 0
        txtPesquisa.Focus()
    End Sub

    Private Sub TxtPesquisa_TextChanged(sender As Object, e As EventArgs) Handles txtPesquisa.TextChanged
        CarregaProdutos()
    End Sub

    ''' <summary>The active products with a price whose name holds (or, without glListaPesquisaLikeAtivo, starts with) the text typed.</summary>
    Public Sub CarregaProdutos()
        Dim lRs As New Recordset
        Dim lNome As String = txtPesquisa.Text.Trim & "%"

        If glListaPesquisaLikeAtivo Then lNome = "%" & lNome
        lRs.OpenService("SELECT Codigo, Nome, ExPrecoVenda FROM Produto WHERE Inativo = 0 AND ExPrecoVenda > 0 AND Nome LIKE " & ValorSQL(lNome, Recordset.TP.Texto) & " ORDER BY Nome", "Produto", "GERAL", False, True, 0)
        grdProdutos.DataSource = lRs.DataTable.DefaultView
        grdProdutos.Columns("Codigo").HeaderText = "Código"
        grdProdutos.Columns("ExPrecoVenda").HeaderText = "Preço"
        grdProdutos.Columns("ExPrecoVenda").DefaultCellStyle.Format = "N2"
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        IncluiProduto()
    End Sub

    Private Sub GrdProdutos_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdProdutos.CellDoubleClick
        If e.RowIndex >= 0 Then IncluiProduto()
    End Sub

    ''' <summary>Puts the chosen product into the comanda of the sales screen and closes.</summary>
    Private Sub IncluiProduto()
        If grdProdutos.CurrentRow Is Nothing Then Exit Sub

        Dim lProduto As DataRowView = grdProdutos.CurrentRow.DataBoundItem
        pbFormPrincipal.GravaItemPesquisa(New Classes.PbCItemObj(lProduto("Codigo"), lProduto("ExPrecoVenda")))
        Close()
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As EventArgs) Handles cmdFechar.Click
        Close()
    End Sub

End Class
