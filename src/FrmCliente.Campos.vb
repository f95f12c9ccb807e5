' Implements the customer form's field logic: picking the next free customer code, validating and
' uppercasing the entry fields, filling address data from CEP and city lookups, and a keyboard
' dispatcher that drives the form through browse, new and edit states. ProcessaEvento is the hub:
' F2 and F5 set fTipo to "N" or "A" and enable the data group, Escape resets fTipo to "" and
' clears the form, and F3 either saves the record or, while browsing, opens a comanda for the
' shown customer and copies the selected history items into it. fTipo, fCodigo, fCodigoAnt and the
' pb and gl values are state shared with the rest of the class and with other forms.
Imports CentralCompumate.Net

Partial Public Class FrmCliente
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the next unused customer code. It starts from the stored "ClientePROXIMOCLIENTE"
    ''' setting, clamps it into the allowed range, then steps upward until no Forcli row has that
    ''' code.
    ''' </summary>
    Private Function ProximoCliente() As Long
        Dim Rst As New Recordset
        Dim wCliente As Long
        Dim maximoCliente As Long
        Dim minimoCliente As Long
        Dim SQLCliente As String

        ' With per-branch inclusion on, the range is the company code followed by five digits. For
        ' company code 3 that is 300000 to 399999. Otherwise the range is 0 to 9999999.
        If PegaEntradaPadraoService("ClienteINCLUSAOCLIENTEFILIAL") = "1" Then
            minimoCliente = glTblEmpresa.Fields("Codigo") & "00000"
            maximoCliente = glTblEmpresa.Fields("Codigo") & "99999"
        Else
            minimoCliente = "00000"
            maximoCliente = "9999999"
        End If

        SQLCliente = PegaEntradaPadraoService("ClientePROXIMOCLIENTE")

        Cursor.Current = Cursors.WaitCursor

        wCliente = glCommander.ValNull(SQLCliente, "**")

        ' A stored value outside the range, such as one left by another branch, restarts the
        ' search at the range minimum.
        If wCliente < minimoCliente Or wCliente > maximoCliente Then
            wCliente = minimoCliente
        End If

        ' The unrestricted minimum is 0, so this moves the first candidate to 1.
        If wCliente = 0 Then
            wCliente = 1
        End If

        ' Each pass issues one query. A long run of taken codes costs one round trip per code.
        Do

            'VERIFICA SE JA EXISTE
            MyExtensions.OpenService(Rst, "SELECT Codigo FROM Forcli WHERE Codigo = " & wCliente, "ForCli", "GERAL", False, True, 0)

            If Rst.EOF Then
                Exit Do
            Else
                wCliente += 1
            End If
        Loop

        ' The saved value is the code being handed out, not the one after it. The next call starts
        ' on this code and only moves past it once a Forcli row with that code exists.
        GravaEntradaPadraoService("ClientePROXIMOCLIENTE", wCliente)

        ProximoCliente = wCliente
        Cursor.Current = Cursors.Default
    End Function

    ''' <summary>
    ''' Returns True only when every check passes. The first failing check ends the function with
    ''' False, usually after moving focus to the offending field. With byParcial set, the
    ''' duplicate-document, branch-range and duplicate-name checks are skipped; the F3 comanda path
    ''' uses this.
    ''' </summary>
    Private Function Verifica_Campos(Optional byParcial As Boolean = False) As Boolean
        '*************************************************************************************
        'VERIFICA SE TUDO FOI PREENCHIDO
        '*************************************************************************************
        Dim I As Byte
        Dim Rst As New Recordset

        Verifica_Campos = False

        SetaCamposObrigatorios()

        '+------------------------------------------------------------------------------+'
        '|Verifica campos de preenchimento obrigatorio                                  |'
        '+------------------------------------------------------------------------------+'
        If Not txtNome.Verifica Then
            Exit Function
        End If

        ' Each control's Verifica result is taken in order, so the user is sent to the first field
        ' that fails.
        If Not txtEndereco.Verifica Then Exit Function
        If Not txtDocumento.Verifica Then Exit Function
        If Not txtRG.Verifica Then Exit Function
        If Not txtCidade.Verifica Then Exit Function
        If Not txtPais.Verifica Then Exit Function
        If Not txtCEP.Verifica Then Exit Function
        If Not txtBairro.Verifica Then Exit Function
        If Not txtReferencia.Verifica Then Exit Function
        If Not txtUF.Verifica Then Exit Function
        If Not txtFone.Verifica Then Exit Function

        '+------------------------------------------------------------------------------+'
        '|Procura regiao do estado                                                      |'
        '+------------------------------------------------------------------------------+'
        MyExtensions.OpenService(Rst, "SELECT REGIAO FROM UFREGIAO WHERE ESTADO = '" + Replace(txtUF.Text, "'", "''") + "'", "UFREGIAO", "GERAL", False, True, 0)

        ' The UF must exist in UFREGIAO and its Regiao must be numeric. Otherwise the state is
        ' reported as not registered.
        With Rst
            If .EOF Then
                MsgBox("ESTADO/UF não cadastrado [" + txtUF.Text + "]")
                txtUF.Focus()
                Exit Function
            Else
                If Not IsNumeric(.Fields("Regiao")) Then
                    MsgBox("ESTADO/UF não cadastrado [" + txtUF.Text + "]")
                    txtUF.Focus()
                    Exit Function
                End If
            End If
        End With

        '+------------------------------------------------------------------------------+'
        '|Verifica CNPJ/CPF conforme o tipo de documento                                |'
        '+------------------------------------------------------------------------------+'
        If CDbl(Strings.Left(cmbTipoDocumento.Text, 1)) = 1 Then
            If Not Module1.VerificaCGC_CPF(0, txtDocumento.Text) Then
                txtDocumento.Focus()
                Exit Function
            End If
        End If

        If CDbl(Strings.Left(cmbTipoDocumento.Text, 1)) = 2 Then
            If Not Module1.VerificaCGC_CPF(1, txtDocumento.Text) Then
                txtDocumento.Focus()
                Exit Function
            End If
        End If

        If Not byParcial Then

            '+------------------------------------------------------------------------------+'
            '|Verifica Clientes com mesmo nome e mesmo documento                            |'
            '+------------------------------------------------------------------------------+'
            If fTipo = "N" Then

                ' A duplicate document does not block saving. The user may confirm, and the
                ' default button is No.
                If DocumentoJaExiste() Then
                    If MsgBox("Gravar assim mesmo ?", vbQuestion + vbYesNo + vbDefaultButton2) = vbNo Then
                        txtDocumento.Focus()
                        Exit Function
                    End If
                End If

                Dim Min As Long, max As Long

                Min = glTblEmpresa.Fields("Codigo") & "00000"
                max = glTblEmpresa.Fields("Codigo") & "99999"

                ' The code range is enforced only when per-branch inclusion is on and the company
                ' code is greater than FilialPadrao. For company code 2, fCodigo must be between
                ' 200000 and 299999.
                If PegaEntradaPadraoService("ClienteINCLUSAOCLIENTEFILIAL") = "1" Then
                    If glTblEmpresa.Fields("Codigo") > glTblEmpresa.Fields("FilialPadrao") Then
                        If fCodigo < Min Or fCodigo > max Then
                            MsgBox("Codigo do Cliente/Fornec. fora do intervalo permitido para esta filial")
                            Exit Function
                        End If
                    End If
                End If

                ' Looks up a customer with the same trimmed name and type I. A match only asks for
                ' confirmation; it never blocks.
                MyExtensions.OpenService(Rst, "SELECT Codigo, Nome FROM Forcli WHERE Tipo = " & I & " AND Nome = '" + Replace(Trim(txtNome.Text), "'", "''") & "'", "ForCli", "GERAL", False, True, 0)

                If Not Rst.EOF Then
                    If MsgBox("O registro " & Rst.Fields("Codigo") & " possui o mesmo nome! CONTINUAR GRAVAÇÃO ? ", vbYesNo + vbQuestion, "Mensagem") = vbNo Then
                        Exit Function
                    End If
                End If
            End If
        End If

        '+------------------------------------------------------------------------------+'
        '|Converte campos em maiusculo                                                  |'
        '+------------------------------------------------------------------------------+'
        txtUF.Text = UCase(txtUF.Text)
        ' Uppercasing happens only after all checks pass, so a rejected form keeps the user's
        ' original casing.
        txtNome.Text = UCase(txtNome.Text)
        txtEndereco.Text = UCase(txtEndereco.Text)
        txtCidade.Text = UCase(txtCidade.Text)
        txtBairro.Text = UCase(txtBairro.Text)
        txtReferencia.Text = UCase(txtReferencia.Text)

        Verifica_Campos = True

    End Function

    ''' <summary>
    ''' Returns True, after telling the user which code already holds it, when another Forcli row
    ''' has the same document text. An unfilled field, whose text still equals the mask, returns
    ''' False without querying.
    ''' </summary>
    Private Function DocumentoJaExiste() As Boolean
        '*************************************************************************************
        ': Name             : Documento jah existente                                         :'
        ': Description      : procura se documento jah existe                                 :'
        '*************************************************************************************
        Dim Rst As New Recordset
        'default  retorna false

        DocumentoJaExiste = False

        If txtDocumento.Text = txtDocumento.Mascara Then
            Exit Function
        End If

        MyExtensions.OpenService(Rst, "select codigo from forcli where documento = '" & Replace(txtDocumento.Text, "'", "''") & "'", "ForCli", "GERAL", False, True, 0)

        With Rst
            If Not .EOF Then
                MsgBox("CNPJ/CPF/CEI já cadastrado no codigo = " & Rst.Fields("Codigo"))
                DocumentoJaExiste = True
            Else
                Exit Function 'tabela ta vazia,  logo o documento nao existe
            End If
        End With
    End Function

    Private Sub TxtHoraEntrega_GotFocus(sender As System.Object, e As System.EventArgs)
        txtHoraEntrega.SelecionaTexto()
    End Sub
    ''' <summary>
    ''' An invalid time resets the field to its bare mask. Focus goes back to the field only if it
    ''' is enabled, which avoids trying to focus a locked control.
    ''' </summary>
    Private Sub TxtHoraEntrega_LostFocus(sender As System.Object, e As System.EventArgs)
        If Not IsDate(txtHoraEntrega.Text) Then
            MsgBox("Hora inválida!", MsgBoxStyle.Critical, "Erro")
            txtHoraEntrega.Text = txtHoraEntrega.Mascara
            If txtHoraEntrega.Enabled Then
                txtHoraEntrega.Focus()
                txtHoraEntrega.SelecionaTexto()
            End If

        End If
    End Sub
    Private Sub TxtHoraEntrega_MouseClick(sender As System.Object, e As System.EventArgs)
        txtHoraEntrega.SelecionaTexto()
    End Sub

    ''' <summary>
    ''' Runs the same document check as Verifica_Campos but ignores the result. Leaving the field
    ''' only shows whatever feedback VerificaCGC_CPF gives and never holds focus.
    ''' </summary>
    Private Sub TxtDocumento_LostFocus(sender As System.Object, e As System.EventArgs)
        If CDbl(Strings.Left(cmbTipoDocumento.Text, 1)) = 1 Then
            Call Module1.VerificaCGC_CPF(0, txtDocumento.Text)
        End If

        If CDbl(Strings.Left(cmbTipoDocumento.Text, 1)) = 2 Then
            Call Module1.VerificaCGC_CPF(1, txtDocumento.Text)
        End If

    End Sub

    Private Sub TxtNome_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then cmbTipoDocumento.Focus()
    End Sub

    ''' <summary>
    ''' On Enter, fills the address from the cep table. An empty field or the untouched mask
    ''' "_____-___" is ignored.
    ''' </summary>
    Private Sub TxtCEP_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)
        Dim Rst As New Recordset

        If e.KeyCode = Keys.Enter Then

            If Len(txtCEP.Text) = 0 Then Exit Sub

            If txtCEP.Text = "_____-___" Then
                Exit Sub
            End If

            MyExtensions.OpenService(Rst, "Select * from cep where codigo = '" + Replace(txtCEP.Text, "'", "''") + "'", "CEP", "GERAL", False, True, 0)

            If Not Rst.EOF Then
                ' Bairro and Endereco are filled only when blank, keeping anything already typed.
                ' Cidade is always replaced, and UF follows the city only if the city lookup finds
                ' a record.
                If Trim(txtBairro.Text) = "" Then txtBairro.Text = Rst.Fields("Bairro")
                If Trim(txtEndereco.Text) = "" Then txtEndereco.Text = Rst.Fields("Endereco")
                txtCidade.Text = Rst.Fields("Cidade")
                txtCidade.ProcuraCadastro()
                If txtCidade.Existe Then txtUF.Text = txtCidade.Tabela("UF")
                LabelCEP.Text = ""
            Else
                LabelCEP.Text = "CEP inexistente no cadastro"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Copies the UF of a found city. The special UF "EX" sets the country code to 0; any other UF
    ''' uses the company's country code.
    ''' </summary>
    Private Sub TxtCidade_LostFocus(sender As System.Object, e As System.EventArgs)
        If txtCidade.Existe Then
            txtUF.Text = txtCidade.Tabela("UF")
            If UCase(txtUF.Text) <> "EX" Then
                txtPais.Text = glTblEmpresa.Fields("CodPais")
                txtPais.ProcuraCadastro()
            Else
                txtPais.Text = 0
                txtPais.ProcuraCadastro()
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the search dialog sets txtCodigo, MostraDados loads the chosen record into the form.
    ''' </summary>
    Private Sub CmdLista_Click(sender As System.Object, e As System.EventArgs)
        ProcuraCadastroGeral(Me.txtCodigo, "")
        MostraDados()
    End Sub

    Private Sub CmdListaCidade_Click(sender As System.Object, e As System.EventArgs)
        ProcuraCadastroGeral(Me.txtCidade, "")
    End Sub

    Private Sub CmdListaPais_Click(sender As System.Object, e As System.EventArgs)
        ProcuraCadastroGeral(Me.txtPais, "")
    End Sub

    Private Sub CmdListaCEP_Click(sender As System.Object, e As System.EventArgs)
        ProcuraCadastroGeral(Me.txtCEP, "")
    End Sub

    ''' <summary>
    ''' Central key handler, also called from Enter in txtFone and txtCodigo. fTipo holds the mode
    ''' ("" browsing, "N" new, "A" editing), and gbDados.Enabled tells whether fields are open for
    ''' editing. Several branches test both.
    ''' </summary>
    Public Sub ProcessaEvento(ByVal KeyCode As Integer)
        Dim rstPermissao As Recordset
        Dim rstSeq As Recordset

        rstPermissao = New Recordset
        rstSeq = New Recordset

        If KeyCode = Keys.F1 Then
            frmTeclasAtalhoClasse = New FrmTeclasAtalho
            frmTeclasAtalhoClasse.pbNomeTela = Me.Name
            frmTeclasAtalhoClasse.ShowDialog()
        End If

        'inclusao
        If KeyCode = vbKeyF2 And fTipo = "" Then
            If gbDados.Enabled = False Then
                MyExtensions.OpenService(rstPermissao, "SELECT PERMITIR FROM Operador WHERE Codigo = " & glCommander.Operador, "Operador", "GERAL", False, True, 0)
                If rstPermissao.EOF Then Exit Sub
                If glCommander.ValNull(Mid(rstPermissao.Fields("PERMITIR"), 28, 1), "**") = 0 Then
                    MsgBox("Operador não tem permissão para cadastrar novo cliente!", vbInformation, "Atenção")
                Else
                    ' fTipo is set before ProximoCliente runs, so later validation treats the
                    ' record as new. The company's CEP, city, UF and country fill the form as
                    ' defaults.
                    fTipo = "N"
                    LimpaCampos()
                    LiberaBloqueiaCampos(True)
                    fCodigo = ProximoCliente()
                    txtCodigo.Text = fCodigo
                    txtCEP.Text = glTblEmpresa.Fields("CEP")
                    txtCidade.Text = glTblEmpresa.Fields("CodigoCidade")
                    txtCidade.ProcuraCadastro()
                    txtUF.Text = glTblEmpresa.Fields("UF")
                    txtPais.Text = glTblEmpresa.Fields("CodPais")
                    txtPais.ProcuraCadastro()
                    txtNome.Focus()
                End If
            End If
        End If

        'alteracao
        If KeyCode = vbKeyF5 And fTipo = "" Then
            ' Editing needs browse mode and a positive code. It checks the same 28th character of
            ' PERMITIR as inclusion.
            If gbDados.Enabled = False And txtCodigo.Text > 0 Then
                MyExtensions.OpenService(rstPermissao, "SELECT PERMITIR FROM Operador WHERE Codigo = " & glCommander.Operador, "Operador", "GERAL", False, True, 0)
                If rstPermissao.EOF Then Exit Sub
                If glCommander.ValNull(Mid(rstPermissao.Fields("PERMITIR"), 28, 1), "**") = 0 Then
                    MsgBox("Operador não tem permissão para alterar cliente!", vbInformation, "Atenção")
                Else
                    fTipo = "A"
                    LiberaBloqueiaCampos(True)
                    txtCEP.Focus()
                End If
            End If
        End If

        ' Escape while editing cancels the edit and returns to browse mode. In browse mode it
        ' closes the form.
        If KeyCode = Keys.Escape Then
            If gbDados.Enabled Then
                fTipo = ""
                LimpaCampos()
                LiberaBloqueiaCampos(False)
                txtCodigo.Focus()
            Else
                Me.Close()
                Exit Sub
            End If
        End If


        If KeyCode = Keys.F3 Then

            'Se estiver gravando os dados. Grava
            If gbDados.Enabled And fTipo <> "" Then
                Call Gravacao()

                'Caso n esteje digitando o usuario apertou f3 para fechar a janela.
                'Antes de fecha-la pode-se abrir memto uma comanda para um desse clientes
                'Por isso n deve-se verificar os campos obrigatorios para nao gerar
                'erro.
            Else

                ' Only the partial validation runs here, so the customer is not re-checked for
                ' duplicates or branch range.
                If txtCodigo.Text > 0 Then
                    If Not Verifica_Campos(True) Then
                        Exit Sub
                    End If
                End If

                ' With code 0 the form just closes and no comanda values are set.
                If txtCodigo.Text <> 0 Then
                    txtCodigo.ProcuraCadastro()

                    If txtCodigo.Tabela("Inativo") = 1 Then
                        MsgBox("Cliente INATIVO", vbCritical)
                        Exit Sub
                    End If

                    ' The new comanda number goes to pbComandaVemBuscar or pbComandaTeleEntrega,
                    ' depending on pbVemBuscar. It is always copied to pbComanda, and pbMesa
                    ' becomes 0.
                    Dim lComanda As Double = BuscaProximaComandaTeleEntrega()

                    pbClienteComandaTeleEntregaVemBuscar = txtCodigo.Text
                    If pbVemBuscar Then
                        pbComandaVemBuscar = lComanda
                    Else
                        pbComandaTeleEntrega = lComanda
                    End If
                    pbNomeVemBuscarTeleEntrega = txtNome.Text
                    pbComanda = lComanda
                    pbMesa = 0

                    ' The address code comes from the item at the selected index of
                    ' cmbEnderecoEntregaCODIGO.
                    pbCodigoEnderecoClienteComandaTeleEntregaVemBuscar = cmbEnderecoEntregaCODIGO.Items(cmbEnderecoEntregaCODIGO.SelectedIndex)

                    glDataEntregar = txtDataEntrega.Value
                    glHoraEntregar = txtHoraEntrega.Text

                    ' The date and the time text are joined and parsed together. A time of "19:30"
                    ' on today's date is rejected once the clock has passed 19:30.
                    Dim valor As Date = CDate(glDataEntregar & " " & glHoraEntregar)

                    If valor < Now Then
                        ExibeMensagem("Data/Hora de entrega menor que data/hora atual!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Informacao)
                        If txtDataEntrega.Enabled Then txtDataEntrega.Focus()
                        Exit Sub
                    End If

                    ' History items are written only after every check passes, just before the
                    ' form closes.
                    Call GravaItensDoHistorico()
                End If

                Me.Close()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Copies each checked grid row into a new Comanda row for pbComanda and pbMesa. It then copies
    ''' that row's observations, linked through the old grid Controle, onto the new item.
    ''' </summary>
    Sub GravaItensDoHistorico()
        Dim Rst As Recordset
        Dim rstObs As Recordset
        Dim i As Integer
        Dim lControleItem As Double
        Dim sql As String

        Rst = New Recordset
        rstObs = New Recordset

        ' Commits any pending grid edit so a checkbox just clicked is seen in Selecao.
        grd.EndEdit()

        For i = 0 To grd.RowCount - 1
            If grd.Rows(i).Cells("Selecao").Value = True Then
                Rst.Clear()
                Rst.Add("Controle", "@Controle", Recordset.TP.Expressao)
                Rst.Add("Comanda", pbComanda, Recordset.TP.Valor)
                Rst.Add("Mesa", pbMesa, Recordset.TP.Valor)
                Rst.Add("Produto", grd.Rows(i).Cells("Produto").Value, Recordset.TP.Valor)
                Rst.Add("Quantidade", grd.Rows(i).Cells("Quantidade").Value, Recordset.TP.Valor)

                ' For weighed items (BalancaTipo "P"), the stored unit value is quantity times
                ' price. A quantity of 0.5 at price 40 stores 20; other items store the price as
                ' is.
                If grd.Rows(i).Cells("BalancaTipo").Value = "P" Then
                    Rst.Add("ValorUnitario", grd.Rows(i).Cells("Quantidade").Value * grd.Rows(i).Cells("ExPrecoVenda").Value, Recordset.TP.Valor)
                Else
                    Rst.Add("ValorUnitario", grd.Rows(i).Cells("ExPrecoVenda").Value, Recordset.TP.Valor)
                End If

                ' Controle and Data are sent as expressions, so the server supplies the key and
                ' the timestamp rather than the client clock.
                Rst.Add("Data", "GETDATE()", Recordset.TP.Expressao)
                Rst.Add("Vendedor", glVendedor, Recordset.TP.Valor)

                glCommander.AtribuirDataOperador(Rst)

                ' The id returned by the insert is the new item's key. It becomes ControleComanda
                ' for the copied observations below.
                lControleItem = Service.ExecuteServiceID(String.Format("INSERT INTO Comanda {0}", Rst.Insert(False)), "GERAL", Guid.NewGuid, False, True)

                '*************************************
                'pegando itens das observações
                '*************************************
                sql = "select ObservacaoCodigo, Valor as ValorSomSub, ComandaItemObservacao.Tipo, ComandaItemObservacao.Qtde "
                sql += "from ComandaItemObservacao "
                sql += "Inner Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
                ' Observations are read by the grid row's original Controle, not by the new key,
                ' which is why they are copied rather than shared.
                sql &= "WHERE ControleComanda = " & grd.Rows(i).Cells("Controle").Value

                MyExtensions.OpenService(rstObs, sql, "ComandaItemObservacao", "GERAL", False, True, 0)
                Do While Not rstObs.EOF
                    Rst.Clear()
                    Rst.Add("Controle", "@Controle", Recordset.TP.Expressao)
                    Rst.Add("ControleComanda", lControleItem, Recordset.TP.Valor)
                    Rst.Add("ObservacaoCodigo", rstObs.Fields("ObservacaoCodigo"), Recordset.TP.Valor)
                    Rst.Add("ValorSomSub", rstObs.Fields("ValorSomSub"), Recordset.TP.Valor)
                    Rst.Add("Tipo", rstObs.Fields("Tipo"), Recordset.TP.Valor)
                    Rst.Add("Qtde", rstObs.Fields("Qtde"), Recordset.TP.Valor)
                    glCommander.AtribuirDataOperador(Rst)
                    Call Service.ExecuteServiceID(String.Format("INSERT INTO ComandaItemObservacao {0}", Rst.Insert(False)), "GERAL", Guid.NewGuid, False, True)
                    rstObs.MoveNext()
                Loop

            End If
        Next
    End Sub

    ''' <summary>
    ''' Enter in the phone field acts as F3, saving when editing or confirming the customer when
    ''' browsing.
    ''' </summary>
    Private Sub TxtFone_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ProcessaEvento(Keys.F3)
        End If
    End Sub

    ''' <summary>
    ''' Records the code present when the field gains focus. Enter compares against it to see
    ''' whether the user typed a new code.
    ''' </summary>
    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs)
        fCodigoAnt = glCommander.ValNull(txtCodigo.Text, "**")
    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs)
        Dim ProcuraDoc As Boolean

        If e.KeyCode = Keys.Enter Then

            ' Enter on an unchanged code acts as F3. A changed code first goes through
            ' ProcuraDocumento, and only if the flag stays False is the record loaded and the code
            ' text selected.
            If fCodigoAnt = glCommander.ValNull(txtCodigo.Text, "**") Then
                ProcessaEvento(Keys.F3)
            Else
                Call ProcuraDocumento(ProcuraDoc)

                If Not ProcuraDoc Then
                    MostraDados()
                    txtCodigo.SelectionStart = 0
                    txtCodigo.SelectionLength = Len(txtCodigo.Text)
                End If
            End If

            ' The baseline is refreshed, so a second Enter on the same code triggers F3.
            fCodigoAnt = glCommander.ValNull(txtCodigo.Text, "**")

        End If
    End Sub

    ''' <summary>
    ''' Runs the document search on leaving the field. The returned flag is not used.
    ''' </summary>
    Private Sub TxtCodigo_LostFocus(sender As Object, e As EventArgs)
        Dim lNovo As Boolean

        Call ProcuraDocumento(lNovo)
    End Sub

End Class
