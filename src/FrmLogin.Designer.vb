<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLogin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLogin))
        Me.txtOperador = New TextBoxEx.TextBoxEx()
        Me.txtSenha = New TextBoxEx.TextBoxEx()
        Me.cmdFechar = New Namtuk.MyCommandButtonNET()
        Me.cmdOK = New Namtuk.MyCommandButtonNET()
        Me.SuspendLayout()
        '
        'txtOperador
        '
        Me.txtOperador.Aver = ""
        Me.txtOperador.BackColor = System.Drawing.SystemColors.Window
        Me.txtOperador.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtOperador.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtOperador.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtOperador.Base = Nothing
        Me.txtOperador.CampoTela = "1"
        Me.txtOperador.CasasDecimais = CType(0, Byte)
        Me.txtOperador.DBCampo = ""
        Me.txtOperador.Existe = False
        Me.txtOperador.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOperador.ListaPesquisa = ""
        Me.txtOperador.Location = New System.Drawing.Point(259, 27)
        Me.txtOperador.Mascara = ""
        Me.txtOperador.MaxLength = 12
        Me.txtOperador.MinLength = 0
        Me.txtOperador.Name = "txtOperador"
        Me.txtOperador.Obrigatorio = False
        Me.txtOperador.PermiteNegativo = False
        Me.txtOperador.SimularEnter = True
        Me.txtOperador.Size = New System.Drawing.Size(75, 22)
        Me.txtOperador.Sql = "Select * from T Where Codigo = ?"
        Me.txtOperador.Tabela = Nothing
        Me.txtOperador.TabIndex = 0
        Me.txtOperador.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tcNumber
        Me.txtOperador.txtNome = Nothing
        Me.txtOperador.ValorPadrao = ""
        Me.txtOperador.Value = ""
        '
        'txtSenha
        '
        Me.txtSenha.Aver = ""
        Me.txtSenha.BackColor = System.Drawing.SystemColors.Window
        Me.txtSenha.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtSenha.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtSenha.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtSenha.Base = Nothing
        Me.txtSenha.CampoTela = "1"
        Me.txtSenha.CasasDecimais = CType(0, Byte)
        Me.txtSenha.DBCampo = ""
        Me.txtSenha.Existe = False
        Me.txtSenha.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenha.ListaPesquisa = ""
        Me.txtSenha.Location = New System.Drawing.Point(259, 57)
        Me.txtSenha.Mascara = ""
        Me.txtSenha.MaxLength = 0
        Me.txtSenha.MinLength = 0
        Me.txtSenha.Name = "txtSenha"
        Me.txtSenha.Obrigatorio = False
        Me.txtSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenha.PermiteNegativo = False
        Me.txtSenha.SimularEnter = True
        Me.txtSenha.Size = New System.Drawing.Size(75, 22)
        Me.txtSenha.Sql = "Select * from T Where Codigo = ?"
        Me.txtSenha.Tabela = Nothing
        Me.txtSenha.TabIndex = 1
        Me.txtSenha.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.tcNumber
        Me.txtSenha.txtNome = Nothing
        Me.txtSenha.ValorPadrao = ""
        Me.txtSenha.Value = ""
        '
        'cmdFechar
        '
        Me.cmdFechar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdFechar.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdFechar.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.cmdFechar.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdFechar.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdFechar.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdFechar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdFechar.BorderColor = System.Drawing.Color.FromArgb(CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer))
        Me.cmdFechar.Depth = CType(2, Short)
        Me.cmdFechar.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.ecOnMouseOut
        Me.cmdFechar.DropDownPicture = Nothing
        Me.cmdFechar.DropDownWidth = CType(18, Short)
        Me.cmdFechar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFechar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFechar.ForeColorDisabled = System.Drawing.SystemColors.GrayText
        Me.cmdFechar.ForeColorDown = System.Drawing.SystemColors.ControlText
        Me.cmdFechar.ForeColorFocus = System.Drawing.SystemColors.ControlText
        Me.cmdFechar.ForeColorOver = System.Drawing.SystemColors.HotTrack
        Me.cmdFechar.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.cmdFechar.Image = Nothing
        Me.cmdFechar.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdFechar.ImageDisabled = Nothing
        Me.cmdFechar.ImageDown = Nothing
        Me.cmdFechar.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.ecNoImageEffect
        Me.cmdFechar.ImageFocus = Nothing
        Me.cmdFechar.ImageOffset = New System.Drawing.Point(2, -1)
        Me.cmdFechar.ImageOver = Nothing
        Me.cmdFechar.Location = New System.Drawing.Point(246, 129)
        Me.cmdFechar.Name = "cmdFechar"
        Me.cmdFechar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdFechar.Size = New System.Drawing.Size(87, 29)
        Me.cmdFechar.TabIndex = 5
        Me.cmdFechar.Text = "   &Fechar"
        Me.cmdFechar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFechar.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.ecNoEffect
        Me.cmdFechar.TextEffectSize = 1.0!
        Me.cmdFechar.TextFadeCycle = CType(-1, Short)
        Me.cmdFechar.TextFadeSpeed = CType(10, Short)
        Me.cmdFechar.TextOffset = New System.Drawing.Point(6, 0)
        Me.cmdFechar.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdOK.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.cmdOK.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdOK.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdOK.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdOK.BorderColor = System.Drawing.Color.FromArgb(CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer))
        Me.cmdOK.Depth = CType(2, Short)
        Me.cmdOK.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.ecOnMouseOut
        Me.cmdOK.DropDownPicture = Nothing
        Me.cmdOK.DropDownWidth = CType(18, Short)
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ForeColorDisabled = System.Drawing.SystemColors.GrayText
        Me.cmdOK.ForeColorDown = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ForeColorFocus = System.Drawing.SystemColors.ControlText
        Me.cmdOK.ForeColorOver = System.Drawing.SystemColors.HotTrack
        Me.cmdOK.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.cmdOK.Image = Nothing
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.ImageDisabled = Nothing
        Me.cmdOK.ImageDown = Nothing
        Me.cmdOK.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.ecNoImageEffect
        Me.cmdOK.ImageFocus = Nothing
        Me.cmdOK.ImageOffset = New System.Drawing.Point(4, 0)
        Me.cmdOK.ImageOver = Nothing
        Me.cmdOK.Location = New System.Drawing.Point(155, 129)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(87, 29)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "      &OK"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.ecNoEffect
        Me.cmdOK.TextEffectSize = 1.0!
        Me.cmdOK.TextFadeCycle = CType(-1, Short)
        Me.cmdOK.TextFadeSpeed = CType(10, Short)
        Me.cmdOK.TextOffset = New System.Drawing.Point(6, 0)
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'FrmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(339, 170)
        Me.Controls.Add(Me.txtSenha)
        Me.Controls.Add(Me.txtOperador)
        Me.Controls.Add(Me.cmdFechar)
        Me.Controls.Add(Me.cmdOK)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLogin"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login Comanda"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As Namtuk.MyCommandButtonNET
    Friend WithEvents cmdFechar As Namtuk.MyCommandButtonNET
    Friend WithEvents txtOperador As TextBoxEx.TextBoxEx
    Friend WithEvents txtSenha As TextBoxEx.TextBoxEx

End Class
