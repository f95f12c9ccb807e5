Partial Class FrmCliente

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCliente))
        Me.txtCodigo = New TextBoxEx.TextBoxEx()
        Me.cmdLista = New Namtuk.MyCommandButtonNET()
        Me.txtNome = New TextBoxEx.TextBoxEx()
        Me.gbDados = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDocumento = New TextBoxEx.TextBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.txtRG = New TextBoxEx.TextBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtBairro = New TextBoxEx.TextBoxEx()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtEndereco = New TextBoxEx.TextBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdListaCEP = New Namtuk.MyCommandButtonNET()
        Me.txtCEP = New TextBoxEx.TextBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtUF = New TextBoxEx.TextBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtNomeCidade = New TextBoxEx.TextBoxEx()
        Me.cmdListaCidade = New Namtuk.MyCommandButtonNET()
        Me.txtCidade = New TextBoxEx.TextBoxEx()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LabelCEP = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtNumeroEndereco = New TextBoxEx.TextBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtNomePais = New TextBoxEx.TextBoxEx()
        Me.cmdListaPais = New Namtuk.MyCommandButtonNET()
        Me.txtPais = New TextBoxEx.TextBoxEx()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.txtOBS = New System.Windows.Forms.TextBox()
        Me.lblOBS = New System.Windows.Forms.Label()
        Me.txtReferencia = New TextBoxEx.TextBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtFone = New TextBoxEx.TextBoxEx()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.grd = New System.Windows.Forms.DataGridView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtDataEntrega = New System.Windows.Forms.DateTimePicker()
        Me.txtHoraEntrega2 = New System.Windows.Forms.DateTimePicker()
        Me.txtHoraEntrega = New TextBoxEx.TextBoxEx()
        Me.cmdAdicionarEndereco = New Namtuk.MyCommandButtonNET()
        Me.cmbEnderecoEntrega = New System.Windows.Forms.ComboBox()
        Me.cmbEndereco = New System.Windows.Forms.ComboBox()
        Me.cmbEnderecoEntregaCODIGO = New System.Windows.Forms.ComboBox()
        Me.cmdExcluir = New Namtuk.MyCommandButtonNET()
        Me.cmdAlterar = New Namtuk.MyCommandButtonNET()
        Me.lblEnderecoEntrega = New System.Windows.Forms.Label()
        Me.cmdMenosComanda = New Namtuk.MyCommandButtonNET()
        Me.cmdMaisComanda = New Namtuk.MyCommandButtonNET()
        Me.txtComanda = New TextBoxEx.TextBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.gbDados.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtCodigo
        '
        Me.txtCodigo.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCodigo.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtCodigo.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtCodigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigo.Location = New System.Drawing.Point(12, 30)
        Me.txtCodigo.Mascara = ""
        Me.txtCodigo.Name = "txtCodigo"
        Me.txtCodigo.SimularEnter = False
        Me.txtCodigo.Size = New System.Drawing.Size(150, 22)
        Me.txtCodigo.TabIndex = 0
        Me.txtCodigo.Text = "0"
        Me.txtCodigo.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        Me.txtCodigo.ValorPadrao = "0"
        '
        'cmdLista
        '
        Me.cmdLista.Location = New System.Drawing.Point(166, 29)
        Me.cmdLista.Name = "cmdLista"
        Me.cmdLista.Size = New System.Drawing.Size(32, 24)
        Me.cmdLista.TabIndex = 1
        Me.cmdLista.TabStop = False
        Me.cmdLista.Text = "..."
        Me.cmdLista.UseVisualStyleBackColor = True
        '
        'txtNome
        '
        Me.txtNome.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNome.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNome.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNome.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNome.Location = New System.Drawing.Point(206, 30)
        Me.txtNome.Mascara = ""
        Me.txtNome.MaxLength = 60
        Me.txtNome.Name = "txtNome"
        Me.txtNome.SimularEnter = True
        Me.txtNome.Size = New System.Drawing.Size(569, 22)
        Me.txtNome.TabIndex = 2
        '
        'gbDados
        '
        Me.gbDados.BackColor = System.Drawing.Color.Transparent
        Me.gbDados.Controls.Add(Me.Label2)
        Me.gbDados.Controls.Add(Me.cmbTipoDocumento)
        Me.gbDados.Controls.Add(Me.Label1)
        Me.gbDados.Controls.Add(Me.txtDocumento)
        Me.gbDados.Controls.Add(Me.Label3)
        Me.gbDados.Controls.Add(Me.txtRG)
        Me.gbDados.Controls.Add(Me.Label9)
        Me.gbDados.Controls.Add(Me.txtFone)
        Me.gbDados.Controls.Add(Me.Label4)
        Me.gbDados.Controls.Add(Me.txtCEP)
        Me.gbDados.Controls.Add(Me.cmdListaCEP)
        Me.gbDados.Controls.Add(Me.LabelCEP)
        Me.gbDados.Controls.Add(Me.Label5)
        Me.gbDados.Controls.Add(Me.txtEndereco)
        Me.gbDados.Controls.Add(Me.Label11)
        Me.gbDados.Controls.Add(Me.txtNumeroEndereco)
        Me.gbDados.Controls.Add(Me.Label6)
        Me.gbDados.Controls.Add(Me.txtBairro)
        Me.gbDados.Controls.Add(Me.Label13)
        Me.gbDados.Controls.Add(Me.txtReferencia)
        Me.gbDados.Controls.Add(Me.Label8)
        Me.gbDados.Controls.Add(Me.txtCidade)
        Me.gbDados.Controls.Add(Me.cmdListaCidade)
        Me.gbDados.Controls.Add(Me.txtNomeCidade)
        Me.gbDados.Controls.Add(Me.Label7)
        Me.gbDados.Controls.Add(Me.txtUF)
        Me.gbDados.Controls.Add(Me.Label12)
        Me.gbDados.Controls.Add(Me.txtPais)
        Me.gbDados.Controls.Add(Me.cmdListaPais)
        Me.gbDados.Controls.Add(Me.txtNomePais)
        Me.gbDados.Location = New System.Drawing.Point(12, 60)
        Me.gbDados.Name = "gbDados"
        Me.gbDados.Size = New System.Drawing.Size(763, 222)
        Me.gbDados.TabIndex = 3
        Me.gbDados.TabStop = False
        Me.gbDados.Text = "Dados do cliente"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(130, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "CPF / CNPJ"
        '
        'txtDocumento
        '
        Me.txtDocumento.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtDocumento.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtDocumento.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtDocumento.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDocumento.Location = New System.Drawing.Point(130, 38)
        Me.txtDocumento.Mascara = ""
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.SimularEnter = True
        Me.txtDocumento.Size = New System.Drawing.Size(170, 22)
        Me.txtDocumento.TabIndex = 1
        Me.txtDocumento.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(10, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Tipo"
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDocumento.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoDocumento.FormattingEnabled = True
        Me.cmbTipoDocumento.Items.AddRange(New Object() {"1 - CNPJ", "2 - CPF"})
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(10, 38)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(110, 24)
        Me.cmbTipoDocumento.TabIndex = 0
        '
        'txtRG
        '
        Me.txtRG.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtRG.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtRG.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtRG.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRG.Location = New System.Drawing.Point(310, 38)
        Me.txtRG.Mascara = ""
        Me.txtRG.MaxLength = 20
        Me.txtRG.Name = "txtRG"
        Me.txtRG.SimularEnter = True
        Me.txtRG.Size = New System.Drawing.Size(140, 22)
        Me.txtRG.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(310, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "RG"
        '
        'txtBairro
        '
        Me.txtBairro.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBairro.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtBairro.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtBairro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBairro.Location = New System.Drawing.Point(10, 142)
        Me.txtBairro.Mascara = ""
        Me.txtBairro.MaxLength = 40
        Me.txtBairro.Name = "txtBairro"
        Me.txtBairro.SimularEnter = True
        Me.txtBairro.Size = New System.Drawing.Size(250, 22)
        Me.txtBairro.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(10, 124)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Bairro"
        '
        'txtEndereco
        '
        Me.txtEndereco.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtEndereco.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtEndereco.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtEndereco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEndereco.Location = New System.Drawing.Point(146, 84)
        Me.txtEndereco.Mascara = ""
        Me.txtEndereco.MaxLength = 60
        Me.txtEndereco.Name = "txtEndereco"
        Me.txtEndereco.SimularEnter = True
        Me.txtEndereco.Size = New System.Drawing.Size(434, 22)
        Me.txtEndereco.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(146, 66)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Endereço"
        '
        'cmdListaCEP
        '
        Me.cmdListaCEP.Location = New System.Drawing.Point(104, 83)
        Me.cmdListaCEP.Name = "cmdListaCEP"
        Me.cmdListaCEP.Size = New System.Drawing.Size(32, 24)
        Me.cmdListaCEP.TabIndex = 4
        Me.cmdListaCEP.TabStop = False
        Me.cmdListaCEP.Text = "..."
        Me.cmdListaCEP.UseVisualStyleBackColor = True
        '
        'txtCEP
        '
        Me.txtCEP.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCEP.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtCEP.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtCEP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCEP.Location = New System.Drawing.Point(10, 84)
        Me.txtCEP.Mascara = "_____-___"
        Me.txtCEP.Name = "txtCEP"
        Me.txtCEP.SimularEnter = True
        Me.txtCEP.Size = New System.Drawing.Size(90, 22)
        Me.txtCEP.TabIndex = 3
        Me.txtCEP.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(10, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "CEP"
        '
        'txtUF
        '
        Me.txtUF.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUF.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtUF.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtUF.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUF.Location = New System.Drawing.Point(358, 188)
        Me.txtUF.Mascara = ""
        Me.txtUF.MaxLength = 2
        Me.txtUF.Name = "txtUF"
        Me.txtUF.SimularEnter = True
        Me.txtUF.Size = New System.Drawing.Size(40, 22)
        Me.txtUF.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(358, 170)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "UF"
        '
        'txtNomeCidade
        '
        Me.txtNomeCidade.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNomeCidade.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNomeCidade.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNomeCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNomeCidade.Location = New System.Drawing.Point(120, 188)
        Me.txtNomeCidade.Mascara = ""
        Me.txtNomeCidade.Name = "txtNomeCidade"
        Me.txtNomeCidade.ReadOnly = True
        Me.txtNomeCidade.SimularEnter = False
        Me.txtNomeCidade.Size = New System.Drawing.Size(228, 22)
        Me.txtNomeCidade.TabIndex = 0
        Me.txtNomeCidade.TabStop = False
        '
        'cmdListaCidade
        '
        Me.cmdListaCidade.Location = New System.Drawing.Point(84, 187)
        Me.cmdListaCidade.Name = "cmdListaCidade"
        Me.cmdListaCidade.Size = New System.Drawing.Size(32, 24)
        Me.cmdListaCidade.TabIndex = 10
        Me.cmdListaCidade.TabStop = False
        Me.cmdListaCidade.Text = "..."
        Me.cmdListaCidade.UseVisualStyleBackColor = True
        '
        'txtCidade
        '
        Me.txtCidade.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCidade.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtCidade.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCidade.Location = New System.Drawing.Point(10, 188)
        Me.txtCidade.Mascara = ""
        Me.txtCidade.Name = "txtCidade"
        Me.txtCidade.SimularEnter = True
        Me.txtCidade.Size = New System.Drawing.Size(70, 22)
        Me.txtCidade.TabIndex = 9
        Me.txtCidade.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(10, 170)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Cidade"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(12, 408)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Itens dos últimos pedidos (marque os que o novo pedido repete)"
        '
        'LabelCEP
        '
        Me.LabelCEP.AutoSize = True
        Me.LabelCEP.BackColor = System.Drawing.Color.Transparent
        Me.LabelCEP.ForeColor = System.Drawing.Color.Red
        Me.LabelCEP.Location = New System.Drawing.Point(10, 108)
        Me.LabelCEP.Name = "LabelCEP"
        Me.LabelCEP.Text = ""
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(590, 66)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Número"
        '
        'txtNumeroEndereco
        '
        Me.txtNumeroEndereco.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNumeroEndereco.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNumeroEndereco.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNumeroEndereco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumeroEndereco.Location = New System.Drawing.Point(590, 84)
        Me.txtNumeroEndereco.Mascara = ""
        Me.txtNumeroEndereco.MaxLength = 10
        Me.txtNumeroEndereco.Name = "txtNumeroEndereco"
        Me.txtNumeroEndereco.SimularEnter = True
        Me.txtNumeroEndereco.Size = New System.Drawing.Size(160, 22)
        Me.txtNumeroEndereco.TabIndex = 6
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(408, 170)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "País"
        '
        'txtNomePais
        '
        Me.txtNomePais.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNomePais.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNomePais.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNomePais.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNomePais.Location = New System.Drawing.Point(508, 188)
        Me.txtNomePais.Mascara = ""
        Me.txtNomePais.Name = "txtNomePais"
        Me.txtNomePais.ReadOnly = True
        Me.txtNomePais.SimularEnter = False
        Me.txtNomePais.Size = New System.Drawing.Size(242, 22)
        Me.txtNomePais.TabIndex = 0
        Me.txtNomePais.TabStop = False
        '
        'cmdListaPais
        '
        Me.cmdListaPais.Location = New System.Drawing.Point(472, 187)
        Me.cmdListaPais.Name = "cmdListaPais"
        Me.cmdListaPais.Size = New System.Drawing.Size(32, 24)
        Me.cmdListaPais.TabIndex = 14
        Me.cmdListaPais.TabStop = False
        Me.cmdListaPais.Text = "..."
        Me.cmdListaPais.UseVisualStyleBackColor = True
        '
        'txtPais
        '
        Me.txtPais.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPais.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtPais.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtPais.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPais.Location = New System.Drawing.Point(408, 188)
        Me.txtPais.Mascara = ""
        Me.txtPais.Name = "txtPais"
        Me.txtPais.SimularEnter = True
        Me.txtPais.Size = New System.Drawing.Size(60, 22)
        Me.txtPais.TabIndex = 12
        Me.txtPais.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'lblHelp
        '
        Me.lblHelp.AutoSize = True
        Me.lblHelp.BackColor = System.Drawing.Color.Transparent
        Me.lblHelp.Location = New System.Drawing.Point(12, 562)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Text = "F1 Ajuda   F2 Novo   F3 Gravar / Abrir pedido   F4 Pesquisa   F5 Alterar   ESC Desfazer / Sair"
        '
        'txtOBS
        '
        Me.txtOBS.Location = New System.Drawing.Point(320, 358)
        Me.txtOBS.Multiline = True
        Me.txtOBS.Name = "txtOBS"
        Me.txtOBS.ReadOnly = True
        Me.txtOBS.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOBS.Size = New System.Drawing.Size(455, 38)
        Me.txtOBS.TabIndex = 9
        Me.txtOBS.TabStop = False
        '
        'lblOBS
        '
        Me.lblOBS.AutoSize = True
        Me.lblOBS.BackColor = System.Drawing.Color.Transparent
        Me.lblOBS.Location = New System.Drawing.Point(320, 340)
        Me.lblOBS.Name = "lblOBS"
        Me.lblOBS.Text = "Observação"
        '
        'txtReferencia
        '
        Me.txtReferencia.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtReferencia.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtReferencia.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtReferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReferencia.Location = New System.Drawing.Point(270, 142)
        Me.txtReferencia.Mascara = ""
        Me.txtReferencia.MaxLength = 60
        Me.txtReferencia.Name = "txtReferencia"
        Me.txtReferencia.SimularEnter = True
        Me.txtReferencia.Size = New System.Drawing.Size(480, 22)
        Me.txtReferencia.TabIndex = 8
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(270, 124)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Complemento / Referência"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(460, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Fone (Enter grava)"
        '
        'txtFone
        '
        Me.txtFone.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtFone.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtFone.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtFone.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFone.Location = New System.Drawing.Point(460, 38)
        Me.txtFone.Mascara = ""
        Me.txtFone.MaxLength = 20
        Me.txtFone.Name = "txtFone"
        Me.txtFone.SimularEnter = False
        Me.txtFone.Size = New System.Drawing.Size(170, 22)
        Me.txtFone.TabIndex = 13
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(12, 12)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Código / Fone / CPF / CNPJ"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(206, 12)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "Nome"
        '
        'grd
        '
        Me.grd.BackgroundColor = System.Drawing.Color.White
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Location = New System.Drawing.Point(12, 430)
        Me.grd.Name = "grd"
        Me.grd.Size = New System.Drawing.Size(763, 125)
        Me.grd.TabIndex = 10
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.txtDataEntrega)
        Me.GroupBox1.Controls.Add(Me.txtHoraEntrega)
        Me.GroupBox1.Controls.Add(Me.txtHoraEntrega2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 340)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(300, 56)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data / hora da entrega"
        '
        'txtDataEntrega
        '
        Me.txtDataEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataEntrega.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.txtDataEntrega.Location = New System.Drawing.Point(10, 22)
        Me.txtDataEntrega.Name = "txtDataEntrega"
        Me.txtDataEntrega.Size = New System.Drawing.Size(130, 22)
        Me.txtDataEntrega.TabIndex = 0
        '
        'txtHoraEntrega2
        '
        Me.txtHoraEntrega2.CustomFormat = "HH:mm"
        Me.txtHoraEntrega2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.txtHoraEntrega2.Location = New System.Drawing.Point(220, 22)
        Me.txtHoraEntrega2.Name = "txtHoraEntrega2"
        Me.txtHoraEntrega2.ShowUpDown = True
        Me.txtHoraEntrega2.Size = New System.Drawing.Size(70, 20)
        Me.txtHoraEntrega2.TabStop = False
        Me.txtHoraEntrega2.Visible = False
        '
        'txtHoraEntrega
        '
        Me.txtHoraEntrega.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtHoraEntrega.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtHoraEntrega.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtHoraEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHoraEntrega.Location = New System.Drawing.Point(150, 22)
        Me.txtHoraEntrega.Mascara = "__:__"
        Me.txtHoraEntrega.Name = "txtHoraEntrega"
        Me.txtHoraEntrega.SimularEnter = True
        Me.txtHoraEntrega.Size = New System.Drawing.Size(60, 22)
        Me.txtHoraEntrega.TabIndex = 1
        Me.txtHoraEntrega.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'cmdAdicionarEndereco
        '
        Me.cmdAdicionarEndereco.Location = New System.Drawing.Point(574, 306)
        Me.cmdAdicionarEndereco.Name = "cmdAdicionarEndereco"
        Me.cmdAdicionarEndereco.Size = New System.Drawing.Size(64, 28)
        Me.cmdAdicionarEndereco.TabIndex = 5
        Me.cmdAdicionarEndereco.Text = "Incluir"
        Me.cmdAdicionarEndereco.UseVisualStyleBackColor = True
        '
        'cmbEnderecoEntrega
        '
        Me.cmbEnderecoEntrega.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEnderecoEntrega.Enabled = False
        Me.cmbEnderecoEntrega.FormattingEnabled = True
        Me.cmbEnderecoEntrega.Location = New System.Drawing.Point(168, 309)
        Me.cmbEnderecoEntrega.Name = "cmbEnderecoEntrega"
        Me.cmbEnderecoEntrega.Size = New System.Drawing.Size(400, 21)
        Me.cmbEnderecoEntrega.TabStop = False
        '
        'cmbEndereco
        '
        Me.cmbEndereco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEndereco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEndereco.FormattingEnabled = True
        Me.cmbEndereco.Location = New System.Drawing.Point(12, 308)
        Me.cmbEndereco.Name = "cmbEndereco"
        Me.cmbEndereco.Size = New System.Drawing.Size(150, 24)
        Me.cmbEndereco.TabIndex = 4
        '
        'cmbEnderecoEntregaCODIGO
        '
        Me.cmbEnderecoEntregaCODIGO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEnderecoEntregaCODIGO.FormattingEnabled = True
        Me.cmbEnderecoEntregaCODIGO.Location = New System.Drawing.Point(168, 309)
        Me.cmbEnderecoEntregaCODIGO.Name = "cmbEnderecoEntregaCODIGO"
        Me.cmbEnderecoEntregaCODIGO.Size = New System.Drawing.Size(60, 21)
        Me.cmbEnderecoEntregaCODIGO.TabStop = False
        Me.cmbEnderecoEntregaCODIGO.Visible = False
        '
        'cmdExcluir
        '
        Me.cmdExcluir.Location = New System.Drawing.Point(710, 306)
        Me.cmdExcluir.Name = "cmdExcluir"
        Me.cmdExcluir.Size = New System.Drawing.Size(65, 28)
        Me.cmdExcluir.TabIndex = 7
        Me.cmdExcluir.Text = "Excluir"
        Me.cmdExcluir.UseVisualStyleBackColor = True
        '
        'cmdAlterar
        '
        Me.cmdAlterar.Location = New System.Drawing.Point(642, 306)
        Me.cmdAlterar.Name = "cmdAlterar"
        Me.cmdAlterar.Size = New System.Drawing.Size(64, 28)
        Me.cmdAlterar.TabIndex = 6
        Me.cmdAlterar.Text = "Alterar"
        Me.cmdAlterar.UseVisualStyleBackColor = True
        '
        'lblEnderecoEntrega
        '
        Me.lblEnderecoEntrega.AutoSize = True
        Me.lblEnderecoEntrega.BackColor = System.Drawing.Color.Transparent
        Me.lblEnderecoEntrega.Location = New System.Drawing.Point(12, 290)
        Me.lblEnderecoEntrega.Name = "lblEnderecoEntrega"
        Me.lblEnderecoEntrega.Text = "Endereço de entrega"
        '
        'cmdMenosComanda
        '
        Me.cmdMenosComanda.Location = New System.Drawing.Point(610, 402)
        Me.cmdMenosComanda.Name = "cmdMenosComanda"
        Me.cmdMenosComanda.Size = New System.Drawing.Size(30, 24)
        Me.cmdMenosComanda.TabIndex = 11
        Me.cmdMenosComanda.Text = "-"
        Me.cmdMenosComanda.UseVisualStyleBackColor = True
        '
        'cmdMaisComanda
        '
        Me.cmdMaisComanda.Location = New System.Drawing.Point(688, 402)
        Me.cmdMaisComanda.Name = "cmdMaisComanda"
        Me.cmdMaisComanda.Size = New System.Drawing.Size(30, 24)
        Me.cmdMaisComanda.TabIndex = 13
        Me.cmdMaisComanda.Text = "+"
        Me.cmdMaisComanda.UseVisualStyleBackColor = True
        '
        'txtComanda
        '
        Me.txtComanda.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtComanda.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtComanda.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtComanda.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComanda.Location = New System.Drawing.Point(644, 403)
        Me.txtComanda.Mascara = ""
        Me.txtComanda.Name = "txtComanda"
        Me.txtComanda.ReadOnly = True
        Me.txtComanda.SimularEnter = False
        Me.txtComanda.Size = New System.Drawing.Size(40, 22)
        Me.txtComanda.TabIndex = 12
        Me.txtComanda.TabStop = False
        Me.txtComanda.Text = "1"
        Me.txtComanda.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtComanda.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(556, 408)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Pedidos"
        '
        'FrmCliente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(787, 584)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.cmdMaisComanda)
        Me.Controls.Add(Me.txtComanda)
        Me.Controls.Add(Me.cmdMenosComanda)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtOBS)
        Me.Controls.Add(Me.lblOBS)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdExcluir)
        Me.Controls.Add(Me.cmdAlterar)
        Me.Controls.Add(Me.cmdAdicionarEndereco)
        Me.Controls.Add(Me.cmbEnderecoEntregaCODIGO)
        Me.Controls.Add(Me.cmbEnderecoEntrega)
        Me.Controls.Add(Me.cmbEndereco)
        Me.Controls.Add(Me.lblEnderecoEntrega)
        Me.Controls.Add(Me.gbDados)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.cmdLista)
        Me.Controls.Add(Me.txtCodigo)
        Me.Controls.Add(Me.Label14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cliente"
        Me.gbDados.ResumeLayout(False)
        Me.gbDados.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

        ' The handlers of FrmCliente.Campos.vb and FrmCliente.Historico.vb that carry no Handles clause.
        AddHandler Me.txtCodigo.GotFocus, AddressOf Me.TxtCodigo_GotFocus
        AddHandler Me.txtCodigo.KeyDown, AddressOf Me.TxtCodigo_KeyDown
        AddHandler Me.txtCodigo.LostFocus, AddressOf Me.TxtCodigo_LostFocus
        AddHandler Me.cmdLista.Click, AddressOf Me.CmdLista_Click
        AddHandler Me.txtNome.KeyDown, AddressOf Me.TxtNome_KeyDown
        AddHandler Me.cmbTipoDocumento.SelectedIndexChanged, AddressOf Me.VerificaDocumento
        AddHandler Me.txtDocumento.LostFocus, AddressOf Me.TxtDocumento_LostFocus
        AddHandler Me.txtCEP.KeyDown, AddressOf Me.TxtCEP_KeyDown
        AddHandler Me.cmdListaCEP.Click, AddressOf Me.CmdListaCEP_Click
        AddHandler Me.txtCidade.LostFocus, AddressOf Me.TxtCidade_LostFocus
        AddHandler Me.cmdListaCidade.Click, AddressOf Me.CmdListaCidade_Click
        AddHandler Me.cmdListaPais.Click, AddressOf Me.CmdListaPais_Click
        AddHandler Me.txtFone.KeyDown, AddressOf Me.TxtFone_KeyDown
        AddHandler Me.cmbEndereco.SelectedIndexChanged, AddressOf Me.CmbEndereco_SelectedIndexChanged
        AddHandler Me.cmdAdicionarEndereco.Click, AddressOf Me.CmdAdicionarEndereco_Click
        AddHandler Me.cmdAlterar.Click, AddressOf Me.CmdAlterar_Click
        AddHandler Me.cmdExcluir.Click, AddressOf Me.CmdExcluir_Click
        AddHandler Me.txtHoraEntrega.GotFocus, AddressOf Me.TxtHoraEntrega_GotFocus
        AddHandler Me.txtHoraEntrega.LostFocus, AddressOf Me.TxtHoraEntrega_LostFocus
        AddHandler Me.txtHoraEntrega.MouseClick, AddressOf Me.TxtHoraEntrega_MouseClick
        AddHandler Me.cmdMenosComanda.Click, AddressOf Me.CmdMenosComanda_Click
        AddHandler Me.cmdMaisComanda.Click, AddressOf Me.CmdMaisComanda_Click
        AddHandler Me.grd.CellPainting, AddressOf Me.Grd_CellPainting
        AddHandler Me.grd.ColumnHeaderMouseClick, AddressOf Me.Grd_ColumnHeaderMouseClick

    End Sub

End Class
