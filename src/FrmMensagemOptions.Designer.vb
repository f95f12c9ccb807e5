<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMensagemOptions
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
        Me.groupBox = New System.Windows.Forms.GroupBox()
        Me.lblMensagem = New System.Windows.Forms.Label()
        Me.btnInicial = New System.Windows.Forms.Button()
        Me.groupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBox
        '
        Me.groupBox.BackColor = System.Drawing.Color.Transparent
        Me.groupBox.Controls.Add(Me.lblMensagem)
        Me.groupBox.Location = New System.Drawing.Point(12, 12)
        Me.groupBox.Name = "groupBox"
        Me.groupBox.Size = New System.Drawing.Size(287, 121)
        Me.groupBox.TabIndex = 1
        Me.groupBox.TabStop = False
        '
        'lblMensagem
        '
        Me.lblMensagem.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMensagem.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensagem.Location = New System.Drawing.Point(3, 16)
        Me.lblMensagem.Name = "lblMensagem"
        Me.lblMensagem.Padding = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.lblMensagem.Size = New System.Drawing.Size(281, 72)
        Me.lblMensagem.TabIndex = 1
        Me.lblMensagem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMensagem.Visible = False
        '
        'btnInicial
        '
        Me.btnInicial.Location = New System.Drawing.Point(-100, 103)
        Me.btnInicial.Name = "btnInicial"
        Me.btnInicial.Size = New System.Drawing.Size(69, 40)
        Me.btnInicial.TabIndex = 0
        Me.btnInicial.Text = "Button1"
        Me.btnInicial.UseVisualStyleBackColor = True
        '
        'FrmMensagemOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.BackgroundImage = My.Resources.Resources.BackgroundVemBuscar
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(311, 102)
        Me.Controls.Add(Me.btnInicial)
        Me.Controls.Add(Me.groupBox)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMensagemOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmMensagemOptions"
        Me.groupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBox As GroupBox
    Friend WithEvents lblMensagem As Label
    Friend WithEvents btnInicial As Button
End Class
