<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAutoPeso
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BalancaTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblPeso = New ZBobb.AlphaBlendTextBox()
        Me.lblBalanca = New Namtuk.MyCommandButtonNET()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'BalancaTimer
        '
        Me.BalancaTimer.Interval = 300
        '
        'lblPeso
        '
        Me.lblPeso.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblPeso.BackAlpha = 0
        Me.lblPeso.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblPeso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblPeso.Font = New System.Drawing.Font("Microsoft Sans Serif", 99.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeso.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblPeso.Location = New System.Drawing.Point(207, 74)
        Me.lblPeso.MaxLength = 50
        Me.lblPeso.Name = "lblPeso"
        Me.lblPeso.Size = New System.Drawing.Size(562, 151)
        Me.lblPeso.TabIndex = 63
        Me.lblPeso.TabStop = False
        Me.lblPeso.Text = "350g"
        Me.lblPeso.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblBalanca
        '
        Me.lblBalanca.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBalanca.Appearance = Namtuk.MyCommandButtonNET.ecAppearance.XP
        Me.lblBalanca.AppearanceMode = Namtuk.MyCommandButtonNET.ecAppearanceMode.Office2007
        Me.lblBalanca.BackColor = System.Drawing.Color.LimeGreen
        Me.lblBalanca.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblBalanca.BackColorDown = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblBalanca.BackColorFocus = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblBalanca.BackColorOver = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblBalanca.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.lblBalanca.BorderColor = System.Drawing.Color.Green
        Me.lblBalanca.Depth = CType(2, Short)
        Me.lblBalanca.DepthEvent = Namtuk.MyCommandButtonNET.ecEvents.Move
        Me.lblBalanca.DropDownPicture = Nothing
        Me.lblBalanca.DropDownWidth = CType(18, Short)
        Me.lblBalanca.Enabled = False
        Me.lblBalanca.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanca.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBalanca.ForeColorDisabled = System.Drawing.SystemColors.ControlText
        Me.lblBalanca.ForeColorDown = System.Drawing.SystemColors.ControlText
        Me.lblBalanca.ForeColorFocus = System.Drawing.SystemColors.ControlText
        Me.lblBalanca.ForeColorOver = System.Drawing.SystemColors.HotTrack
        Me.lblBalanca.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.lblBalanca.GradientType = Namtuk.MyCommandButtonNET.ecGradientType.Linear
        Me.lblBalanca.Image = Nothing
        Me.lblBalanca.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBalanca.ImageDisabled = Nothing
        Me.lblBalanca.ImageDown = Nothing
        Me.lblBalanca.ImageEffect = Namtuk.MyCommandButtonNET.ecImageEffect.None
        Me.lblBalanca.ImageFocus = Nothing
        Me.lblBalanca.ImageOffset = New System.Drawing.Point(0, 0)
        Me.lblBalanca.ImageOver = Nothing
        Me.lblBalanca.Location = New System.Drawing.Point(426, 524)
        Me.lblBalanca.Name = "lblBalanca"
        Me.lblBalanca.ShowFocus = False
        Me.lblBalanca.Size = New System.Drawing.Size(124, 18)
        Me.lblBalanca.TabIndex = 62
        Me.lblBalanca.Text = "lblBalanca"
        Me.lblBalanca.TextEffect = Namtuk.MyCommandButtonNET.ecTextEffect.None
        Me.lblBalanca.TextEffectSize = 1.5!
        Me.lblBalanca.TextFadeCycle = CType(-1, Short)
        Me.lblBalanca.TextFadeSpeed = CType(10, Short)
        Me.lblBalanca.TextOffset = New System.Drawing.Point(0, 0)
        Me.lblBalanca.UseVisualStyleBackColor = False
        Me.lblBalanca.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 300
        '
        'FrmAutoPeso
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(947, 600)
        Me.Controls.Add(Me.lblPeso)
        Me.Controls.Add(Me.lblBalanca)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "FrmAutoPeso"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmAutoPeso"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BalancaTimer As System.Windows.Forms.Timer
    Friend WithEvents lblPeso As ZBobb.AlphaBlendTextBox
    Friend WithEvents lblBalanca As Namtuk.MyCommandButtonNET
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
