<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEndereco
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEndereco))
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNome = New TextBoxEx.TextBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCEP = New TextBoxEx.TextBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtFone = New TextBoxEx.TextBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtEndereco = New TextBoxEx.TextBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtNumeroEndereco = New TextBoxEx.TextBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtReferencia = New TextBoxEx.TextBoxEx()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtBairro = New TextBoxEx.TextBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCidade = New TextBoxEx.TextBoxEx()
        Me.txtNomeCidade = New TextBoxEx.TextBoxEx()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtUF = New TextBoxEx.TextBoxEx()
        Me.cmdFechar = New Namtuk.MyCommandButtonNET()
        Me.cmdOK = New Namtuk.MyCommandButtonNET()
        Me.SuspendLayout()
        '
        'lblCliente
        '
        Me.lblCliente.AutoSize = True
        Me.lblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCliente.Location = New System.Drawing.Point(12, 12)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Nome do endereço"
        '
        'txtNome
        '
        Me.txtNome.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNome.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNome.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNome.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNome.Location = New System.Drawing.Point(12, 58)
        Me.txtNome.Mascara = ""
        Me.txtNome.MaxLength = 30
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Obrigatorio = True
        Me.txtNome.SimularEnter = True
        Me.txtNome.Size = New System.Drawing.Size(250, 22)
        Me.txtNome.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(272, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "CEP"
        '
        'txtCEP
        '
        Me.txtCEP.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCEP.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtCEP.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtCEP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCEP.Location = New System.Drawing.Point(272, 58)
        Me.txtCEP.Mascara = "_____-___"
        Me.txtCEP.Name = "txtCEP"
        Me.txtCEP.SimularEnter = True
        Me.txtCEP.Size = New System.Drawing.Size(90, 22)
        Me.txtCEP.TabIndex = 1
        Me.txtCEP.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(372, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Fone"
        '
        'txtFone
        '
        Me.txtFone.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtFone.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtFone.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtFone.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFone.Location = New System.Drawing.Point(372, 58)
        Me.txtFone.Mascara = ""
        Me.txtFone.MaxLength = 20
        Me.txtFone.Name = "txtFone"
        Me.txtFone.SimularEnter = True
        Me.txtFone.Size = New System.Drawing.Size(186, 22)
        Me.txtFone.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 86)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Endereço"
        '
        'txtEndereco
        '
        Me.txtEndereco.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtEndereco.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtEndereco.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtEndereco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEndereco.Location = New System.Drawing.Point(12, 104)
        Me.txtEndereco.Mascara = ""
        Me.txtEndereco.MaxLength = 60
        Me.txtEndereco.Name = "txtEndereco"
        Me.txtEndereco.Obrigatorio = True
        Me.txtEndereco.SimularEnter = True
        Me.txtEndereco.Size = New System.Drawing.Size(440, 22)
        Me.txtEndereco.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(462, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Número"
        '
        'txtNumeroEndereco
        '
        Me.txtNumeroEndereco.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNumeroEndereco.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNumeroEndereco.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNumeroEndereco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumeroEndereco.Location = New System.Drawing.Point(462, 104)
        Me.txtNumeroEndereco.Mascara = ""
        Me.txtNumeroEndereco.MaxLength = 10
        Me.txtNumeroEndereco.Name = "txtNumeroEndereco"
        Me.txtNumeroEndereco.SimularEnter = True
        Me.txtNumeroEndereco.Size = New System.Drawing.Size(96, 22)
        Me.txtNumeroEndereco.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 132)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Complemento / Referência"
        '
        'txtReferencia
        '
        Me.txtReferencia.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtReferencia.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtReferencia.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtReferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReferencia.Location = New System.Drawing.Point(12, 150)
        Me.txtReferencia.Mascara = ""
        Me.txtReferencia.MaxLength = 60
        Me.txtReferencia.Name = "txtReferencia"
        Me.txtReferencia.SimularEnter = True
        Me.txtReferencia.Size = New System.Drawing.Size(546, 22)
        Me.txtReferencia.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Bairro"
        '
        'txtBairro
        '
        Me.txtBairro.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtBairro.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtBairro.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtBairro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBairro.Location = New System.Drawing.Point(12, 196)
        Me.txtBairro.Mascara = ""
        Me.txtBairro.MaxLength = 40
        Me.txtBairro.Name = "txtBairro"
        Me.txtBairro.SimularEnter = True
        Me.txtBairro.Size = New System.Drawing.Size(250, 22)
        Me.txtBairro.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(272, 178)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Cidade"
        '
        'txtCidade
        '
        Me.txtCidade.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtCidade.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtCidade.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCidade.Location = New System.Drawing.Point(272, 196)
        Me.txtCidade.Mascara = ""
        Me.txtCidade.Name = "txtCidade"
        Me.txtCidade.SimularEnter = True
        Me.txtCidade.Size = New System.Drawing.Size(60, 22)
        Me.txtCidade.TabIndex = 7
        Me.txtCidade.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tbxInteiro
        '
        'txtNomeCidade
        '
        Me.txtNomeCidade.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtNomeCidade.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtNomeCidade.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtNomeCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNomeCidade.Location = New System.Drawing.Point(336, 196)
        Me.txtNomeCidade.Mascara = ""
        Me.txtNomeCidade.Name = "txtNomeCidade"
        Me.txtNomeCidade.ReadOnly = True
        Me.txtNomeCidade.SimularEnter = False
        Me.txtNomeCidade.Size = New System.Drawing.Size(170, 22)
        Me.txtNomeCidade.TabIndex = 0
        Me.txtNomeCidade.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(516, 178)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "UF"
        '
        'txtUF
        '
        Me.txtUF.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUF.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtUF.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtUF.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUF.Location = New System.Drawing.Point(516, 196)
        Me.txtUF.Mascara = ""
        Me.txtUF.MaxLength = 2
        Me.txtUF.Name = "txtUF"
        Me.txtUF.SimularEnter = True
        Me.txtUF.Size = New System.Drawing.Size(42, 22)
        Me.txtUF.TabIndex = 8
        '
        'cmdFechar
        '
        Me.cmdFechar.Location = New System.Drawing.Point(376, 236)
        Me.cmdFechar.Name = "cmdFechar"
        Me.cmdFechar.Size = New System.Drawing.Size(87, 29)
        Me.cmdFechar.TabIndex = 10
        Me.cmdFechar.Text = "Cancelar"
        Me.cmdFechar.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(471, 236)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(87, 29)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "Gravar"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'FrmEndereco
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdFechar
        Me.ClientSize = New System.Drawing.Size(570, 277)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdFechar)
        Me.Controls.Add(Me.txtUF)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtNomeCidade)
        Me.Controls.Add(Me.txtCidade)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtBairro)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtReferencia)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtNumeroEndereco)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtEndereco)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFone)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtCEP)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblCliente)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmEndereco"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Endereço de entrega"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCliente As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNome As TextBoxEx.TextBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCEP As TextBoxEx.TextBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtFone As TextBoxEx.TextBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEndereco As TextBoxEx.TextBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroEndereco As TextBoxEx.TextBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtReferencia As TextBoxEx.TextBoxEx
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtBairro As TextBoxEx.TextBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtCidade As TextBoxEx.TextBoxEx
    Friend WithEvents txtNomeCidade As TextBoxEx.TextBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtUF As TextBoxEx.TextBoxEx
    Friend WithEvents cmdFechar As Namtuk.MyCommandButtonNET
    Friend WithEvents cmdOK As Namtuk.MyCommandButtonNET
End Class
