''' <summary>
''' A delivery address of the customer pbForcliCodigo (table Endereco), opened from FrmCliente to
''' add one (pbTipo "N", starting from the customer's CEP and phone) or to change the address
''' pbCodigoEndereco (pbTipo "A").
''' </summary>
Public Class FrmEndereco
    ''' <summary>
    ''' The customer code is shown in the window title label and written to the Forcli column of the
    ''' saved row.
    ''' </summary>
    Public pbForcliCodigo As Double
    ''' <summary>
    ''' Read only when pbTipo is "A": it selects the row to load and limits the UPDATE to that row.
    ''' </summary>
    Public pbCodigoEndereco As Double
    ''' <summary>
    ''' At load only "A" reads an existing row; at save only "N" inserts, and any other value
    ''' updates.
    ''' </summary>
    Public pbTipo As String = ""
    Public pbDocumento As String = ""
    ''' <summary>
    ''' 1 labels the document as CNPJ; any other value labels it as CPF.
    ''' </summary>
    Public pbTipoDocumento As Integer
    Public pbCep As String = ""
    Public pbFone As String = ""

    Private Sub FrmEndereco_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtCidade.Base = "GERAL"
        ' The city lookup is set up here, before ProcuraCadastro runs at the end of the load.
        txtCidade.Sql = "SELECT * FROM Cidade WHERE Codigo = ?"
        txtCidade.txtNome = txtNomeCidade

        lblCliente.Text = "Cliente " & pbForcliCodigo & " - " & If(pbTipoDocumento = 1, "CNPJ ", "CPF ") & pbDocumento

        If pbTipo = "A" Then
            Dim lRs As New Recordset
            ' If no row matches, every field stays empty.
            lRs.OpenService("SELECT * FROM Endereco WHERE Codigo = " & ValorSQL(pbCodigoEndereco, Recordset.TP.Numerico), "Endereco", "GERAL")
            If Not lRs.EOF Then
                txtNome.Text = glCommander.ValNull(lRs.Fields("Nome"), "")
                txtCEP.Text = glCommander.ValNull(lRs.Fields("CEP"), "")
                txtFone.Text = glCommander.ValNull(lRs.Fields("Fone"), "")
                txtEndereco.Text = glCommander.ValNull(lRs.Fields("Endereco"), "")
                txtNumeroEndereco.Text = glCommander.ValNull(lRs.Fields("NumeroEndereco"), "")
                txtReferencia.Text = glCommander.ValNull(lRs.Fields("EnderecoComplemento"), "")
                txtBairro.Text = glCommander.ValNull(lRs.Fields("Bairro"), "")
                txtCidade.Text = glCommander.ValNull(lRs.Fields("CodigoCidade"), "")
                txtUF.Text = glCommander.ValNull(lRs.Fields("UF"), "")
            End If
        Else
            ' A new address starts from the customer's CEP and phone.
            txtCEP.Text = pbCep
            txtFone.Text = pbFone
        End If
        ' Runs in both branches, so the city name is filled from the loaded code, or from an empty
        ' one.
        txtCidade.ProcuraCadastro()
    End Sub

    Private Sub TxtCidade_LostFocus(sender As Object, e As EventArgs) Handles txtCidade.LostFocus
        txtCidade.ProcuraCadastro()
        ' UF is overwritten from the city's row only when the city exists; otherwise the typed UF
        ' stays.
        If txtCidade.Existe Then txtUF.Text = txtCidade.Tabela("UF")
    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As EventArgs) Handles cmdFechar.Click
        Close()
    End Sub

    ''' <summary>Writes the address (name and street are required) and closes.</summary>
    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim lRs As New Recordset
        Dim lGravou As Boolean

        ' If name or street fails Verifica, nothing is written and the form stays open.
        If Not txtNome.Verifica OrElse Not txtEndereco.Verifica Then Exit Sub

        lRs.Add("Forcli", pbForcliCodigo, Recordset.TP.Numerico)
        ' Text fields are trimmed and most are uppercased; CEP is written exactly as typed.
        lRs.Add("Nome", UCase(Trim(txtNome.Text)), Recordset.TP.Texto)
        lRs.Add("CEP", txtCEP.Text, Recordset.TP.Texto)
        lRs.Add("Fone", Trim(txtFone.Text), Recordset.TP.Texto)
        lRs.Add("Endereco", UCase(Trim(txtEndereco.Text)), Recordset.TP.Texto)
        lRs.Add("NumeroEndereco", Trim(txtNumeroEndereco.Text), Recordset.TP.Texto)
        lRs.Add("EnderecoComplemento", UCase(Trim(txtReferencia.Text)), Recordset.TP.Texto)
        lRs.Add("Bairro", UCase(Trim(txtBairro.Text)), Recordset.TP.Texto)
        lRs.Add("CodigoCidade", txtCidade.Text, Recordset.TP.Numerico)
        lRs.Add("Cidade", Trim(txtNomeCidade.Text), Recordset.TP.Texto)
        lRs.Add("UF", UCase(Trim(txtUF.Text)), Recordset.TP.Texto)
        glCommander.AtribuirDataOperador(lRs)

        If pbTipo = "N" Then
            ' The insert counts as saved only when the returned ID is above zero.
            lGravou = ExecuteServiceID("INSERT INTO Endereco " & lRs.Insert(), "GERAL", Guid.NewGuid, False, True) > 0
        Else
            lGravou = ExecuteService("UPDATE Endereco " & lRs.Update() & " WHERE Codigo = " & ValorSQL(pbCodigoEndereco, Recordset.TP.Numerico), "GERAL", Guid.NewGuid, False, True)
        End If

        ' On a failed write the form stays open, so the data can be changed and saved again.
        If lGravou Then Close()
    End Sub
End Class
