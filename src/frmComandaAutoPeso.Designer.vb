<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmComandaAutoPeso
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
        Me.txtComanda = New System.Windows.Forms.TextBox()
        Me.cmdConfirmar = New Namtuk.MyCommandButtonNET()
        Me.SuspendLayout()
        '
        'txtComanda
        '
        Me.txtComanda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComanda.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComanda.Location = New System.Drawing.Point(12, 12)
        Me.txtComanda.Name = "txtComanda"
        Me.txtComanda.Size = New System.Drawing.Size(307, 35)
        Me.txtComanda.TabIndex = 2
        Me.txtComanda.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdConfirmar
        '
        Me.cmdConfirmar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdConfirmar.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdConfirmar.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.cmdConfirmar.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdConfirmar.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.cmdConfirmar.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdConfirmar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdConfirmar.BorderColor = System.Drawing.Color.FromArgb(CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(112, Byte), Integer))
        Me.cmdConfirmar.Depth = CType(2, Short)
        Me.cmdConfirmar.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.ecAlways
        Me.cmdConfirmar.DropDownPicture = Nothing
        Me.cmdConfirmar.DropDownWidth = CType(18, Short)
        Me.cmdConfirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConfirmar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConfirmar.ForeColorDisabled = System.Drawing.SystemColors.GrayText
        Me.cmdConfirmar.ForeColorDown = System.Drawing.SystemColors.ControlText
        Me.cmdConfirmar.ForeColorFocus = System.Drawing.SystemColors.ControlText
        Me.cmdConfirmar.ForeColorOver = System.Drawing.SystemColors.HotTrack
        Me.cmdConfirmar.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.cmdConfirmar.Image = My.Resources.Resources.Ok_24
        Me.cmdConfirmar.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdConfirmar.ImageDisabled = Nothing
        Me.cmdConfirmar.ImageDown = Nothing
        Me.cmdConfirmar.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.ecNoEffect
        Me.cmdConfirmar.ImageFocus = Nothing
        Me.cmdConfirmar.ImageOffset = New System.Drawing.Point(4, 0)
        Me.cmdConfirmar.ImageOver = Nothing
        Me.cmdConfirmar.Location = New System.Drawing.Point(118, 59)
        Me.cmdConfirmar.Name = "cmdConfirmar"
        Me.cmdConfirmar.Size = New System.Drawing.Size(93, 29)
        Me.cmdConfirmar.TabIndex = 3
        Me.cmdConfirmar.Text = "Confirma"
        Me.cmdConfirmar.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.ecNoEffect
        Me.cmdConfirmar.TextEffectSize = 1.0!
        Me.cmdConfirmar.TextFadeCycle = CType(-1, Short)
        Me.cmdConfirmar.TextFadeSpeed = CType(10, Short)
        Me.cmdConfirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdConfirmar.TextOffset = New System.Drawing.Point(0, 0)
        Me.cmdConfirmar.UseVisualStyleBackColor = False
        '
        'FrmComandaAutoPeso
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(331, 100)
        Me.Controls.Add(Me.txtComanda)
        Me.Controls.Add(Me.cmdConfirmar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmComandaAutoPeso"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Informe o código da comanda:"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtComanda As System.Windows.Forms.TextBox
    Friend WithEvents cmdConfirmar As Namtuk.MyCommandButtonNET
End Class
