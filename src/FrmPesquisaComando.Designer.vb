<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPesquisaComando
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPesquisaComando))
        Me.cmdFechar = New Namtuk.MyCommandButtonNET()
        Me.cmdExecutar = New Namtuk.MyCommandButtonNET()
        Me.txtProcura = New TextBoxEx.TextBoxEx()
        Me.SuspendLayout()
        '
        'cmdFechar
        '
        Me.cmdFechar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFechar.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdFechar.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.cmdFechar.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdFechar.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdFechar.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdFechar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdFechar.BorderColor = System.Drawing.Color.FromArgb(CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer))
        Me.cmdFechar.Depth = CType(2, Short)
        Me.cmdFechar.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.ecMouseMove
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
        Me.cmdFechar.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.ecFocus
        Me.cmdFechar.ImageFocus = Nothing
        Me.cmdFechar.ImageOffset = New System.Drawing.Point(4, 0)
        Me.cmdFechar.ImageOver = CType(resources.GetObject("cmdFechar.ImageOver"), System.Drawing.Image)
        Me.cmdFechar.Location = New System.Drawing.Point(349, 159)
        Me.cmdFechar.Name = "cmdFechar"
        Me.cmdFechar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdFechar.Size = New System.Drawing.Size(97, 29)
        Me.cmdFechar.TabIndex = 13
        Me.cmdFechar.Text = "Fechar"
        Me.cmdFechar.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.ecEffectNone
        Me.cmdFechar.TextEffectSize = 1.0!
        Me.cmdFechar.TextFadeCycle = CType(-1, Short)
        Me.cmdFechar.TextFadeSpeed = CType(10, Short)
        Me.cmdFechar.TextOffset = New System.Drawing.Point(4, 0)
        Me.cmdFechar.UseVisualStyleBackColor = False
        '
        'cmdExecutar
        '
        Me.cmdExecutar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExecutar.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdExecutar.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.cmdExecutar.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdExecutar.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdExecutar.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdExecutar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdExecutar.BorderColor = System.Drawing.Color.FromArgb(CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer))
        Me.cmdExecutar.Depth = CType(2, Short)
        Me.cmdExecutar.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.ecMouseMove
        Me.cmdExecutar.DropDownPicture = Nothing
        Me.cmdExecutar.DropDownWidth = CType(18, Short)
        Me.cmdExecutar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExecutar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExecutar.ForeColorDisabled = System.Drawing.SystemColors.GrayText
        Me.cmdExecutar.ForeColorDown = System.Drawing.SystemColors.ControlText
        Me.cmdExecutar.ForeColorFocus = System.Drawing.SystemColors.ControlText
        Me.cmdExecutar.ForeColorOver = System.Drawing.SystemColors.HotTrack
        Me.cmdExecutar.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.cmdExecutar.Image = Nothing
        Me.cmdExecutar.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExecutar.ImageDisabled = Nothing
        Me.cmdExecutar.ImageDown = Nothing
        Me.cmdExecutar.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.ecFocus
        Me.cmdExecutar.ImageFocus = Nothing
        Me.cmdExecutar.ImageOffset = New System.Drawing.Point(3, 0)
        Me.cmdExecutar.ImageOver = Nothing
        Me.cmdExecutar.Location = New System.Drawing.Point(235, 159)
        Me.cmdExecutar.Name = "cmdExecutar"
        Me.cmdExecutar.Size = New System.Drawing.Size(108, 29)
        Me.cmdExecutar.TabIndex = 12
        Me.cmdExecutar.Text = "Executar"
        Me.cmdExecutar.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.ecEffectNone
        Me.cmdExecutar.TextEffectSize = 1.0!
        Me.cmdExecutar.TextFadeCycle = CType(-1, Short)
        Me.cmdExecutar.TextFadeSpeed = CType(10, Short)
        Me.cmdExecutar.TextOffset = New System.Drawing.Point(5, 0)
        Me.cmdExecutar.UseVisualStyleBackColor = False
        '
        'txtProcura
        '
        Me.txtProcura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProcura.Aver = ""
        Me.txtProcura.BackColor = System.Drawing.SystemColors.Window
        Me.txtProcura.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtProcura.BackColorNormal = System.Drawing.SystemColors.Window
        Me.txtProcura.BackColorObrigatorio = System.Drawing.Color.MistyRose
        Me.txtProcura.Base = Nothing
        Me.txtProcura.CampoTela = "1"
        Me.txtProcura.CasasDecimais = CType(0, Byte)
        Me.txtProcura.DBCampo = ""
        Me.txtProcura.Existe = False
        Me.txtProcura.ListaPesquisa = ""
        Me.txtProcura.Location = New System.Drawing.Point(12, 12)
        Me.txtProcura.Mascara = ""
        Me.txtProcura.MinLength = 0
        Me.txtProcura.Multiline = True
        Me.txtProcura.Name = "txtProcura"
        Me.txtProcura.Obrigatorio = False
        Me.txtProcura.PermiteNegativo = False
        Me.txtProcura.SimularEnter = True
        Me.txtProcura.Size = New System.Drawing.Size(434, 137)
        Me.txtProcura.Sql = "Select * from T Where Codigo = ?"
        Me.txtProcura.Tabela = Nothing
        Me.txtProcura.TabIndex = 18
        Me.txtProcura.TipoCampo = TextBoxEx.TextBoxEx.TipoCampoConstants.Nenhum
        Me.txtProcura.txtNome = Nothing
        Me.txtProcura.ValorPadrao = ""
        Me.txtProcura.Value = ""
        '
        'frmPesquisaComando
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 197)
        Me.Controls.Add(Me.txtProcura)
        Me.Controls.Add(Me.cmdFechar)
        Me.Controls.Add(Me.cmdExecutar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmPesquisaComando"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Comando SQL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdFechar As Namtuk.MyCommandButtonNET
    Friend WithEvents cmdExecutar As Namtuk.MyCommandButtonNET
    Friend WithEvents txtProcura As TextBoxEx.TextBoxEx
End Class
