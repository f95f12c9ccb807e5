' The part of Module1 that needs FrmCliente and the list search (Pesquisa) in the build.
Partial Module Module1

    ' The customer form open for a delivery or pickup order, and its shortcut list (F1).
    Public frmClienteClasse As FrmCliente
    Public frmTeclasAtalhoClasse As FrmTeclasAtalho

    ''' <summary>
    ''' The list search of a field (FrmCliente's F4 and list buttons): the search list byCampo's
    ''' ListaPesquisa names (Pesquisa, over ListaPesquisa), filtered by byWhere; the code chosen goes
    ''' into byCampo, which then looks it up.
    ''' </summary>
    Public Sub ProcuraCadastroGeral(byCampo As TextBoxEx.TextBoxEx, byWhere As String)
        Dim lPesquisa As New Pesquisa

        If lPesquisa.MontaListaSQL(byCampo.ListaPesquisa, byWhere) Then
            byCampo.Text = lPesquisa.glCodigo
            byCampo.ProcuraCadastro()
        End If
    End Sub

End Module
