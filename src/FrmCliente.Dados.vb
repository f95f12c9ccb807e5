' Customer form used when taking an order, either for pick-up or for delivery depending on
' pbVemBuscar. Load wires the lookup boxes and then calls MostraDados, which finds a customer by
' code, or by a phone fragment of 8 or more characters, and fills the fields, the address combos
' and the grid. Gravacao confirms the entry, checks it with ExisteRegistro and Verifica_Campos,
' then inserts or updates Forcli and rebuilds the phone contact through AtualizaContatoModoNovo.
' These methods share the fields fCodigo (current customer code), fTipo ("N" while creating a new
' customer, "" otherwise) and the recordset fTblCadastro, so the order of calls decides which
' record they see.
Imports TextBoxEx
Imports CentralCompumate.Net
Imports AlphaBlendTextBox
Imports TouchTerminalVenda.BO.Cliente
Imports MessagingToolkit.Barcode

Partial Public Class FrmCliente
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delivery date picker; the first activation sets it to today's date with the time part at
    ''' midnight.
    ''' </summary>
    Private WithEvents txtDataEntrega As System.Windows.Forms.DateTimePicker

    ''' <summary>
    ''' Activated fires each time the form regains focus, for example after a message box or a
    ''' lookup closes. The fAtivo flag, cleared in Load, limits the default date and time to the
    ''' first activation so later activations do not overwrite the user's edits.
    ''' </summary>
    Private Sub FrmCliente_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not fAtivo Then
            txtDataEntrega.Value = New Date(Now.Year, Now.Month, Now.Day)


            ' Before noon the suggested delivery time is 12:00. From noon on it is the current
            ' time plus 15 minutes.
            If Now.Hour >= 12 Then

                Dim vdTimeAtual = Now.Hour
                Dim vdTimeMinuto = Now.Minute

                ' Carries the minutes into the hour. At 13:50, 50 + 15 = 65 > 59, so the hour
                ' becomes 14 and the minute 50 - 45 = 5, giving 14:05. At 13:40 the result is
                ' 13:55.
                If vdTimeMinuto + 15 > 59 Then
                    vdTimeAtual += 1
                    vdTimeMinuto -= 45
                Else
                    vdTimeMinuto += 15
                End If

                ' At 23:50 the carry gives hour 24, which New Date rejects, so it wraps to 0 and
                ' the text shows 00:05. Only the HH:mm text is used, so the date part is not
                ' advanced.
                If vdTimeAtual = 24 Then vdTimeAtual = 0

                txtHoraEntrega.Text = New Date(Now.Year, Now.Month, Now.Day, vdTimeAtual, vdTimeMinuto, 0).ToString("HH:mm")
            Else
                txtHoraEntrega.Text = New Date(Now.Year, Now.Month, Now.Day, 12, 0, 0).ToString("HH:mm")

            End If

            fAtivo = True
            txtCodigo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Image.FromFile keeps the image file open until the image is disposed, so the background is
    ''' released before the form itself.
    ''' </summary>
    Private Sub FrmCliente_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
        Dispose()
    End Sub

    ''' <summary>
    ''' Enter moves focus with SetPosDown only when the active control is not a TextBoxEx.
    ''' </summary>
    Private Sub FrmCliente_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Not TypeOf ActiveControl Is TextBoxEx.TextBoxEx Then
                SetPosDown()
            End If
        End If

        ' Escape, F1, F2, F3 and F5 all go to ProcessaEvento with the key code. Or evaluates every
        ' comparison, which does no harm here.
        If e.KeyCode = Keys.Escape Or _
            e.KeyCode = Keys.F1 Or _
            e.KeyCode = Keys.F2 Or _
            e.KeyCode = Keys.F3 Or _
            e.KeyCode = Keys.F5 _
        Then ProcessaEvento(e.KeyCode)

        ' F4 opens the lookup for the focused TextBoxEx with an empty filter. It does nothing on
        ' other controls.
        If e.KeyCode = Keys.F4 Then
            If TypeOf ActiveControl Is TextBoxEx.TextBoxEx Then
                ProcuraCadastroGeral(ActiveControl, "")
            End If
        End If
    End Sub

    Private Sub FrmCliente_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        fAtivo = False

        ' Background: in pick-up mode it is the white file from the Skin folder or the embedded
        ' resource. In delivery mode it is the white file only when that flag is set; otherwise
        ' the designer's image stays.
        If pbVemBuscar Then

            If glTelaFundoBrancoVemBuscar Then
                Me.BackgroundImage = System.Drawing.Image.FromFile(glCommander.Path & "\Skin\BackgroundJanela\BackgroundFundoBranco.png")
            Else
                Me.BackgroundImage = My.Resources.ResourceManager.GetObject("BackgroundVemBuscar")
            End If

            Me.Text = "Cliente - VEM BUSCAR"

        Else

            If glTelaFundoBrancoTeleEntrega Then
                Me.BackgroundImage = System.Drawing.Image.FromFile(glCommander.Path & "\Skin\BackgroundJanela\BackgroundFundoBranco.png")
            End If

            Me.Text = "Cliente - TELE ENTREGA"
        End If


        ' Each lookup box gets the GERAL database, its search list, a query whose ? takes the
        ' typed code, and the box that shows the found name.
        txtCEP.ListaPesquisa = "cep"

        txtCidade.Base = "GERAL"
        txtCidade.ListaPesquisa = "cidade"
        txtCidade.Sql = "SELECT * FROM Cidade WHERE Codigo = ?"
        txtCidade.txtNome = txtNomeCidade

        txtPais.Base = "GERAL"
        txtPais.ListaPesquisa = "livpaises"
        txtPais.Sql = "SELECT * FROM LivPaises WHERE Codigo = ?"
        txtPais.txtNome = txtNomePais

        txtCodigo.Base = "GERAL"
        txtCodigo.ListaPesquisa = "Forcli"
        ' The LEFT JOIN keeps customers who have no Convenio row and adds that agreement's
        ' discount percentage when there is one.
        txtCodigo.Sql = "SELECT Forcli.*, Convenio.PercDesconto " & _
            "FROM Forcli " & _
            "LEFT JOIN Convenio ON Forcli.Convenio = Convenio.Codigo " & _
            "WHERE Forcli.Codigo = ?"

        ' The grid is built before MostraDados, because a found customer makes MostraDados call
        ' AtualizaGrid.
        Call MontaGrid()

        MostraDados()

        ' The form starts in search mode: only the code box and the list button are enabled.
        LiberaBloqueiaCampos(False)

        fUtilizarTecladoVirtual = glTouchTerminalUtilizarTecladoVirtual
    End Sub

    Public Sub AbrirTecladoVirtual()
        If fUtilizarTecladoVirtual Then
            ' A failure to start the on-screen keyboard is ignored, and fOSK is still set.
            On Error Resume Next
            Call Process.Start("osk.exe")
            ' From here on, errors go to the message at Erro.
            On Error GoTo Erro

            fOSK = True
        End If

        txtCodigo.Focus()

        Exit Sub

Erro:
        Call MsgBox("Função AbrirTecladoVirtual" & vbNewLine & _
                    "Erro: " & Err().Number & vbNewLine & _
                    Err().Description, MsgBoxStyle.Critical, "Erro")
    End Sub

    ''' <summary>
    ''' Resets every data field to its default. Cidade and Pais are looked up again after the reset
    ''' so their linked name boxes are refreshed. The address combos drop back to the single
    ''' PRINCIPAL entry and the grid is emptied.
    ''' </summary>
    Private Sub LimpaCampos()
        txtCodigo.SetaPadrao()
        txtNome.SetaPadrao()
        ' Index 1 is the second document type. Its text must start with the digit 2, because
        ' Gravacao stores the first character of the text.
        cmbTipoDocumento.SelectedIndex = 1
        txtDocumento.SetaPadrao()
        txtRG.SetaPadrao()
        txtCEP.SetaPadrao()
        LabelCEP.Text = ""
        txtCidade.SetaPadrao()
        txtCidade.ProcuraCadastro()
        txtUF.SetaPadrao()
        txtPais.SetaPadrao()
        txtPais.ProcuraCadastro()
        txtEndereco.SetaPadrao()
        txtNumeroEndereco.SetaPadrao()
        txtBairro.SetaPadrao()
        txtReferencia.SetaPadrao()
        txtFone.SetaPadrao()
        LabelCEP.Text = ""
        txtOBS.Text = ""

        Me.cmdAdicionarEndereco.Enabled = False
        Me.cmdAlterar.Enabled = False
        Me.cmdExcluir.Enabled = False

        Call Me.CarregaComboEndereco(0)
        Me.cmbEndereco.Enabled = False
        Me.lblEnderecoEntrega.Enabled = False

        Me.grd.DataSource = Nothing

    End Sub

    ''' <summary>
    ''' True turns on edit mode: the data group and name are enabled and the code and list button
    ''' locked. False does the reverse. The observation field's visibility is applied again on each
    ''' call from the global setting.
    ''' </summary>
    Private Sub LiberaBloqueiaCampos(ByVal byEnable As Boolean)
        txtCodigo.Enabled = Not byEnable
        cmdLista.Enabled = Not byEnable
        txtNome.Enabled = byEnable
        gbDados.Enabled = byEnable

        If glTerminalPDVOcultarObservacaoCliente Then
            lblOBS.Visible = False
            txtOBS.Visible = False
        Else
            lblOBS.Visible = True
            txtOBS.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: confirmation, ExisteRegistro (which stops a duplicate new code
    ''' or a missing existing one), Verifica_Campos, then a check that the code is at least 1. Any
    ''' of them can stop the save before anything is written.
    ''' </summary>
    Private Sub Gravacao()
        'grava cliente do pedido...

        'Se quiser Cancelar a gravação
        If (MsgBox("Confirma dados?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Pergunta") = MsgBoxResult.No) Then Exit Sub

        If Not ExisteRegistro() Then Exit Sub

        If Not Verifica_Campos(False) Then Exit Sub

        Dim vbRs As New Recordset

        If fCodigo < 1 Then
            MsgBox("Código " & fCodigo & " não permitido!" & vbNewLine & vbNewLine & "VERIFIQUE!", MsgBoxStyle.Critical, "ERRO")
            Exit Sub
        End If

        ' Add("") comes before the column list here, and again before the ForcliTipo columns
        ' below.
        vbRs.Add("")
        vbRs.Add("Codigo", fCodigo, Recordset.TP.Numerico)
        vbRs.Add("Tipo", 1, Recordset.TP.Numerico)
        vbRs.Add("PPC", 1, Recordset.TP.Numerico)
        vbRs.Add("Nome", Trim(txtNome.Text), Recordset.TP.Text)
        ' The document type is the first character of the combo text. MostraDados selects index
        ' TipoDocumento - 1, so entry i must start with the digit i + 1 for the two to agree.
        vbRs.Add("TipoDocumento", Strings.Left(cmbTipoDocumento.Text, 1), Recordset.TP.Numerico)
        vbRs.Add("Documento", txtDocumento.Text, Recordset.TP.Text)
        vbRs.Add("RG", txtRG.Text, Recordset.TP.Text)
        vbRs.Add("CEP", txtCEP.Text, Recordset.TP.Text)
        vbRs.Add("CodigoCidade", txtCidade.Text, Recordset.TP.Numerico)
        vbRs.Add("CodPais", txtPais.Text, Recordset.TP.Numerico)
        vbRs.Add("Cidade", Trim(txtNomeCidade.Text), Recordset.TP.Text)
        vbRs.Add("UF", Trim(txtUF.Text), Recordset.TP.Text)
        vbRs.Add("Endereco", Trim(txtEndereco.Text), Recordset.TP.Text)
        vbRs.Add("NumeroEndereco", Trim(txtNumeroEndereco.Text), Recordset.TP.Text)
        vbRs.Add("Bairro", Trim(txtBairro.Text), Recordset.TP.Text)
        vbRs.Add("EnderecoComplemento", Trim(txtReferencia.Text), Recordset.TP.Text)
        vbRs.Add("Fone", Trim(txtFone.Text), Recordset.TP.Text)
        vbRs.Add("NovoPocket", 1, Recordset.TP.Numerico)

        ' The one-character string is compared with the number 2 through VB conversion: type 2
        ' stores ClassificacaoICMS 1, any other type stores 0.
        If Strings.Left(cmbTipoDocumento.Text, 1) = 2 Then
            vbRs.Add("ClassificacaoICMS", 1, Recordset.TP.Numerico)
        Else
            vbRs.Add("ClassificacaoICMS", 0, Recordset.TP.Numerico)
        End If

        glCommander.AtribuirDataOperador(vbRs)

        ' In new mode ("N") the customer row gets the terminal's default credit limit and is
        ' inserted, then a ForcliTipo row is inserted linking the code with TipoForcli 1.
        ' "@Controle" is passed as the value for the Controle column.
        If fTipo = "N" Then

            vbRs.Add("LimiteCredito", glCommander.ValNull(glTerminalPDVValorLimiteCredito, "**"))

            Service.ExecuteService(String.Format("INSERT INTO Forcli {0}", vbRs.Insert), "GERAL", Guid.NewGuid, False, True)

            vbRs.Add("")
            vbRs.Add("Controle", "@Controle", Recordset.TP.Numerico)
            vbRs.Add("Forcli", fCodigo, Recordset.TP.Numerico)
            vbRs.Add("TipoForcli", 1, Recordset.TP.Numerico)

            glCommander.AtribuirDataOperador(vbRs)

            Dim vlControleTipo As Double = Service.ExecuteServiceID(String.Format("INSERT INTO ForcliTipo {0}", vbRs.Insert), "GERAL", Guid.NewGuid, False, True)

        Else
            ' The update key comes from txtCodigo rather than fCodigo. The two agree once
            ' MostraDados has loaded the record, since it sets fCodigo from the row it read by
            ' that code.
            Service.ExecuteService(String.Format("UPDATE Forcli {0} WHERE Codigo = {1}", vbRs.Update, Val(txtCodigo.Text)), "GERAL", Guid.NewGuid, False, True)
        End If

        'ATUALIZA FONE NA TABELA DE CONTATO
        Call AtualizaContatoModoNovo(fCodigo, txtFone.Text)

        ' Leaving new mode and going back to search mode before the lookup refresh. The method
        ' ends by running the same action as the F3 key.
        fTipo = ""

        LiberaBloqueiaCampos(False)

        txtCodigo.ProcuraCadastro()

        ProcessaEvento(Keys.F3)
    End Sub

    ''' <summary>
    ''' Replaces one customer's contact. The first Contato row for the customer with OperadorAlt
    ''' &lt;&gt; 0 and its type rows are deleted. A new Contato is inserted when a phone or an email
    ''' is present, then tagged with ContatoTipo rows: Tipo 1 for email, Tipos 7 and 8 for a phone.
    ''' </summary>
    Public Sub AtualizaContatoModoNovo(ByVal byCliente As Double, ByVal byFone As String, Optional ByVal byContato As String = "", Optional ByVal byEmail As String = "")
        'Atualiza Contato
        Dim vbRs As New Recordset
        Dim vbRsST As New Recordset

        'Exclui o contato cadastrado anteriormente
        vbRs.OpenService("select Controle From Contato where OrigemTabela = 'Forcli' and OrigemCodigo = " & byCliente & " AND OperadorAlt <> 0 ", "Contato", "GERAL", False, True, 0)

        Dim vlNovoControle As Double

        ' Only the first matching row is read, so at most one earlier contact is removed per call.
        If Not vbRs.EOF Then

            vlNovoControle = vbRs.Fields("Controle")
            Service.ExclusaoService("Contato", String.Format("WHERE Controle = {0}", vlNovoControle), "GERAL")

            ' With an email, all of the old contact's type rows are deleted. Without one, rows of
            ' Tipo 1, the type this method adds for email, are kept. Gravacao passes no email, so
            ' it always takes the second branch.
            If LCase(Trim(byEmail)) <> "" Then

                Service.ExclusaoService("ContatoTipo", String.Format("WHERE ContatoControle = {0}", vlNovoControle), "GERAL")
            Else
                Service.ExclusaoService("ContatoTipo", String.Format("WHERE ContatoControle = {0} and Tipo <> 1 ", vlNovoControle), "GERAL")
            End If
        End If

        ' Reset so that the type rows below are written only when this call's insert returned a
        ' positive ID.
        vlNovoControle = 0

        'adiciona mais um contato com a possibilidade de não ter email cadastrado
        Dim vlDDD As String = ""
        Dim vlFone As String = ""

        ' The phone is reduced to digits before it goes into the quoted argument of the database
        ' function FormataTelefone, which splits it into DDD and number.
        vbRs.OpenService("Select Fone, DDD from FormataTelefone('" & glCommander.SoNumeros(Trim(byFone), "") & "')", "FormataTelefone", "GERAL", False, True, 0)

        If Not vbRs.EOF Then

            ' The area code is kept only when it is numeric and above zero. A DDD of 0 is stored
            ' as empty text.
            If IsNumeric(vbRs.Fields("DDD")) AndAlso vbRs.Fields("DDD") > 0 Then
                vlDDD = vbRs.Fields("DDD")
            Else
                vlDDD = ""
            End If

            vlFone = vbRs.Fields("Fone")

        End If


        ' An empty email and a phone that formats to empty text skip the insert, so the customer
        ' is left with no contact.
        If (LCase(Trim(byEmail)) <> "" Or Trim(vlFone) <> "") Then

            vbRsST.Clear()
            vbRsST.Add("Controle", "@Controle", Recordset.TP.Numerico)
            vbRsST.Add("OrigemTabela", "Forcli", Recordset.TP.Text)
            vbRsST.Add("OrigemCodigo", byCliente)
            vbRsST.Add("DDI", "55", Recordset.TP.Text)
            vbRsST.Add("DDD", vlDDD, Recordset.TP.Text)
            vbRsST.Add("Fone", vlFone, Recordset.TP.Text)
            If Trim(byContato) <> "" Then vbRsST.Add("Contato", Trim(byContato), Recordset.TP.Text)
            vbRsST.Add("Email", LCase(Trim(byEmail)), Recordset.TP.Text)
            glCommander.AtribuirDataOperador(vbRsST)

            vlNovoControle = Service.ExecuteServiceID(String.Format("INSERT INTO Contato {0}", vbRsST.Insert), "GERAL", Guid.NewGuid, False, True)

        End If

        If LCase(Trim(byEmail)) <> "" And vlNovoControle > 0 Then

            vbRsST.Clear()
            vbRsST.Add("Controle", "@Controle", Recordset.TP.Numerico)
            vbRsST.Add("ContatoControle", vlNovoControle)
            vbRsST.Add("Tipo", 1)
            glCommander.AtribuirDataOperador(vbRsST)

            Service.ExecuteServiceID(String.Format("INSERT INTO ContatoTipo {0}", vbRsST.Insert), "GERAL", Guid.NewGuid, False, True)

        End If

        If Trim(vlFone) <> "" And vlNovoControle > 0 Then

            vbRsST.Clear()
            vbRsST.Add("Controle", "@Controle", Recordset.TP.Numerico)
            vbRsST.Add("ContatoControle", vlNovoControle)
            vbRsST.Add("Tipo", 7)
            glCommander.AtribuirDataOperador(vbRsST)

            Service.ExecuteServiceID(String.Format("INSERT INTO ContatoTipo {0}", vbRsST.Insert), "GERAL", Guid.NewGuid, False, True)

        End If

        If Trim(vlFone) <> "" And vlNovoControle > 0 Then

            vbRsST.Clear()
            vbRsST.Add("Controle", "@Controle", Recordset.TP.Numerico)
            vbRsST.Add("ContatoControle", vlNovoControle)
            vbRsST.Add("Tipo", 8)
            glCommander.AtribuirDataOperador(vbRsST)

            Service.ExecuteServiceID(String.Format("INSERT INTO ContatoTipo {0}", vbRsST.Insert), "GERAL", Guid.NewGuid, False, True)

        End If

    End Sub

    ''' <summary>
    ''' Wraps a query that returns one value in T-SQL that strips non-digit characters one at a time
    ''' with PATINDEX and STUFF until none remain. For example, (51) 3333-4444 becomes 5133334444.
    ''' The value is held in varchar(4000), and the result is "" when no row comes back.
    ''' </summary>
    Private Function SoNumeros_Sql(ByVal bySelect_1_Resultado_Somente As String) As String
        Dim vbRs As New Recordset

        SoNumeros_Sql = ""

        Dim vbSql As String

        vbSql = "DECLARE @string varchar(4000) "
        vbSql = vbSql & "SET @string = (" & bySelect_1_Resultado_Somente & ") "

        vbSql = vbSql & "WHILE PATINDEX('%[^0-9]%',@string) <> 0 "
        vbSql = vbSql & "BEGIN "
        vbSql = vbSql & "SET @string = STUFF(@string,PATINDEX('%[^0-9]%',@string),1,'') "
        vbSql = vbSql & "END "
        vbSql = vbSql & "SELECT @string as SoNumeros_SQL "

        vbRs.OpenService(vbSql, "Comanda", "GERAL", False, True, 0)

        If Not vbRs.EOF Then
            SoNumeros_Sql = vbRs.Fields("SoNumeros_SQL")
        End If

    End Function

    Private Function MostraDados() As Boolean
        Dim vbDt As New DataTable
        Dim vbSql As String

        ' Eight or more characters in the code box are taken as part of a phone number. When a
        ' customer matches, the box is replaced with that customer's code before the normal
        ' lookup.
        If txtCodigo.Text.Length >= 8 Then

            Dim vbRsVinculaCodFone As New Recordset

            vbRsVinculaCodFone.OpenService(MontaRetornaCodCliFromFone(), "ForCli", "GERAL", False, True, 0)

            If Not vbRsVinculaCodFone.EOF Then
                txtCodigo.Text = vbRsVinculaCodFone.Fields("Codigo")
            End If
        End If


        ' Val turns text that is not a number into 0, so an unmatched phone fragment finds no
        ' customer and the fields are cleared.
        vbSql = "SELECT * FROM Forcli WHERE  Codigo = " & Val(txtCodigo.Text)

        MostraDados = False

        txtCodigo.ProcuraCadastro()

        fTblCadastro.OpenService(vbSql, "ForCli", "GERAL", False, True, 0)

        If Not fTblCadastro.EOF Then

            fCodigo = fTblCadastro.Fields("Codigo")
            txtNome.Text = fTblCadastro.Fields("Nome")
            ' The combo index is the stored type minus 1. See the digit rule in LimpaCampos.
            cmbTipoDocumento.SelectedIndex = fTblCadastro.Fields("TipoDocumento") - 1
            txtDocumento.Text = fTblCadastro.Fields("Documento")
            txtRG.Text = fTblCadastro.Fields("RG")
            txtCEP.Text = fTblCadastro.Fields("CEP")
            txtCidade.Text = fTblCadastro.Fields("CodigoCidade")
            txtCidade.ProcuraCadastro()
            txtPais.Text = fTblCadastro.Fields("CodPais")
            txtPais.ProcuraCadastro()
            txtUF.Text = fTblCadastro.Fields("UF")
            txtEndereco.Text = fTblCadastro.Fields("Endereco")
            txtNumeroEndereco.Text = fTblCadastro.Fields("NumeroEndereco")
            txtBairro.Text = fTblCadastro.Fields("Bairro")
            txtReferencia.Text = fTblCadastro.Fields("EnderecoComplemento")
            txtFone.Text = fTblCadastro.Fields("Fone")
            txtOBS.Text = fTblCadastro.Fields("observacoes")

            Me.cmdAdicionarEndereco.Enabled = True
            Me.cmdAlterar.Enabled = True
            Me.cmdExcluir.Enabled = True

            Call Me.CarregaComboEndereco(fCodigo)
            Me.cmbEndereco.Enabled = True
            Me.lblEnderecoEntrega.Enabled = True

            ' Address buttons, combos and grid are loaded only for a customer that was found. The
            ' return value is True only in that case.
            Call AtualizaGrid("1")

        Else
            Me.cmdAdicionarEndereco.Enabled = False
            Me.cmdAlterar.Enabled = False
            Me.cmdExcluir.Enabled = False
            Call Me.CarregaComboEndereco(0)
            Me.cmbEndereco.Enabled = False
            Me.lblEnderecoEntrega.Enabled = False
            LimpaCampos()
            Exit Function
        End If

        MostraDados = True
    End Function

    ''' <summary>
    ''' Three combos are kept index-aligned: the address name, the full address text, and the
    ''' address code. Index 0 is always PRINCIPAL with an empty address and code "0", so callers can
    ''' read the same index in all three. A customer code of 0 or less leaves only that entry.
    ''' </summary>
    Public Sub CarregaComboEndereco(ByVal byCliente As Double)

        cmbEndereco.Items.Clear()
        cmbEnderecoEntrega.Items.Clear()
        cmbEnderecoEntregaCODIGO.Items.Clear()

        cmbEndereco.Items.Add("PRINCIPAL")
        cmbEnderecoEntrega.Items.Add("")
        cmbEnderecoEntregaCODIGO.Items.Add("0")

        If byCliente > 0 Then

            Dim vbRs As New Recordset

            ' Each column goes in through ISNULL: with SQL Server's default null handling a NULL
            ' in any column would make the whole Endereco text NULL.
            vbRs.OpenService("select Codigo, Nome, ISNULL(Endereco, '') + ' ' + ISNULL(NumeroEndereco, '') + ', ' + ISNULL(EnderecoComplemento, '') + ' - ' + ISNULL(Bairro, '') + ' ' + ISNULL(CEP, '') + ', ' + ISNULL(UF, '') as Endereco " & _
                                "from Endereco where forcli = " & byCliente, "Endereco", "GERAL", False, True, 0)

            Do While Not vbRs.EOF
                cmbEndereco.Items.Add(vbRs.Fields("Nome"))
                cmbEnderecoEntrega.Items.Add(vbRs.Fields("Endereco"))
                cmbEnderecoEntregaCODIGO.Items.Add(vbRs.Fields("Codigo"))
                vbRs.MoveNext()
            Loop

        End If

        cmbEndereco.SelectedIndex = 0
        cmbEnderecoEntrega.SelectedIndex = 0
        cmbEnderecoEntregaCODIGO.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Builds a query for the lowest customer code whose Fone contains the typed text. The 17
    ''' nested REPLACE calls strip the 17 listed punctuation characters and the space first. For
    ''' example, a stored (51) 9999-1234 becomes 5199991234, so typing 99991234 matches. Quotes in
    ''' the typed text are doubled so they stay inside the LIKE literal.
    ''' </summary>
    Public Function MontaRetornaCodCliFromFone() As String

        MontaRetornaCodCliFromFone = "select Top 1 Codigo From Forcli Where "

        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "REPLACE( "
        MontaRetornaCodCliFromFone &= "Fone, "
        MontaRetornaCodCliFromFone &= "'(', ''), "
        MontaRetornaCodCliFromFone &= "')', ''), "
        MontaRetornaCodCliFromFone &= "'[', ''), "
        MontaRetornaCodCliFromFone &= "']', ''), "
        MontaRetornaCodCliFromFone &= "'{', ''), "
        MontaRetornaCodCliFromFone &= "'}', ''), "
        MontaRetornaCodCliFromFone &= "' ', ''), "
        MontaRetornaCodCliFromFone &= "'-', ''), "
        MontaRetornaCodCliFromFone &= "'/', ''), "
        MontaRetornaCodCliFromFone &= "'|', ''), "
        MontaRetornaCodCliFromFone &= "'\', ''), "
        MontaRetornaCodCliFromFone &= "'.', ''), "
        MontaRetornaCodCliFromFone &= "',', ''), "
        MontaRetornaCodCliFromFone &= "';', ''), "
        MontaRetornaCodCliFromFone &= "'*', ''), "
        MontaRetornaCodCliFromFone &= "'+', ''), "
        MontaRetornaCodCliFromFone &= "'?', '') "

        MontaRetornaCodCliFromFone &= "like '%" & Replace(txtCodigo.Text, "'", "''") & "%' "

        MontaRetornaCodCliFromFone &= "Order By Codigo "

    End Function

    ''' <summary>
    ''' Loads fCodigo into the shared fTblCadastro and returns False in two cases. One is a code not
    ''' found while in search mode, outside new mode. The other is a code that already exists while
    ''' creating a new customer. When the record is found and fTipo is "", the form is reloaded
    ''' through MostraDados before returning True.
    ''' </summary>
    Public Function ExisteRegistro() As Boolean
        ExisteRegistro = False

        fTblCadastro.OpenService("SELECT * FROM Forcli WHERE Codigo = " & fCodigo, "ForCli", "GERAL", False, True, 0)

        If fTblCadastro.EOF Then
            If Not gbDados.Enabled Then
                If fTipo <> "N" Then
                    MsgBox("Registro não encontrado!", MsgBoxStyle.Critical)
                    txtCodigo.Focus()
                    Exit Function
                End If
            End If
        Else
            If gbDados.Enabled Then
                If fTipo = "N" Then
                    MsgBox("Registro já Existe!", MsgBoxStyle.Critical)
                    txtNome.Focus()
                    Exit Function
                ElseIf fTipo = "" Then
                    MostraDados()
                    txtCodigo.Focus()
                End If
            Else
                If fTipo = "" Then
                    MostraDados()
                    txtCodigo.Focus()
                End If
            End If
        End If

        ExisteRegistro = True
    End Function

End Class
