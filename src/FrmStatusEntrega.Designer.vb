<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStatusEntrega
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStatusEntrega))
        Me.gbStatus = New System.Windows.Forms.GroupBox()
        Me.rBtnEntregue = New System.Windows.Forms.RadioButton()
        Me.rBtnSaiuEntrega = New System.Windows.Forms.RadioButton()
        Me.rBtnAguardandoRetirada = New System.Windows.Forms.RadioButton()
        Me.rBtnEmProducao = New System.Windows.Forms.RadioButton()
        Me.rBtnConfirmado = New System.Windows.Forms.RadioButton()
        Me.rBtnAguardandoLiberacao = New System.Windows.Forms.RadioButton()
        Me.gbStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbStatus
        '
        Me.gbStatus.AutoSize = True
        Me.gbStatus.BackColor = System.Drawing.Color.Transparent
        Me.gbStatus.Controls.Add(Me.rBtnEntregue)
        Me.gbStatus.Controls.Add(Me.rBtnSaiuEntrega)
        Me.gbStatus.Controls.Add(Me.rBtnAguardandoRetirada)
        Me.gbStatus.Controls.Add(Me.rBtnEmProducao)
        Me.gbStatus.Controls.Add(Me.rBtnConfirmado)
        Me.gbStatus.Controls.Add(Me.rBtnAguardandoLiberacao)
        Me.gbStatus.Location = New System.Drawing.Point(12, 3)
        Me.gbStatus.Name = "gbStatus"
        Me.gbStatus.Size = New System.Drawing.Size(304, 300)
        Me.gbStatus.TabIndex = 11
        Me.gbStatus.TabStop = False
        '
        'rBtnEntregue
        '
        Me.rBtnEntregue.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnEntregue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnEntregue.Location = New System.Drawing.Point(3, 241)
        Me.rBtnEntregue.Name = "rBtnEntregue"
        Me.rBtnEntregue.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnEntregue.Size = New System.Drawing.Size(298, 45)
        Me.rBtnEntregue.TabIndex = 16
        Me.rBtnEntregue.TabStop = True
        Me.rBtnEntregue.Text = "Entregue"
        Me.rBtnEntregue.UseVisualStyleBackColor = True
        '
        'rBtnSaiuEntrega
        '
        Me.rBtnSaiuEntrega.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnSaiuEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnSaiuEntrega.Location = New System.Drawing.Point(3, 196)
        Me.rBtnSaiuEntrega.Name = "rBtnSaiuEntrega"
        Me.rBtnSaiuEntrega.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnSaiuEntrega.Size = New System.Drawing.Size(298, 45)
        Me.rBtnSaiuEntrega.TabIndex = 14
        Me.rBtnSaiuEntrega.TabStop = True
        Me.rBtnSaiuEntrega.Text = "Saiu para Entrega"
        Me.rBtnSaiuEntrega.UseVisualStyleBackColor = True
        '
        'rBtnAguardandoRetirada
        '
        Me.rBtnAguardandoRetirada.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnAguardandoRetirada.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnAguardandoRetirada.Location = New System.Drawing.Point(3, 151)
        Me.rBtnAguardandoRetirada.Name = "rBtnAguardandoRetirada"
        Me.rBtnAguardandoRetirada.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnAguardandoRetirada.Size = New System.Drawing.Size(298, 45)
        Me.rBtnAguardandoRetirada.TabIndex = 15
        Me.rBtnAguardandoRetirada.TabStop = True
        Me.rBtnAguardandoRetirada.Text = "Aguardando Retirada"
        Me.rBtnAguardandoRetirada.UseVisualStyleBackColor = True
        '
        'rBtnEmProducao
        '
        Me.rBtnEmProducao.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnEmProducao.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnEmProducao.Location = New System.Drawing.Point(3, 106)
        Me.rBtnEmProducao.Name = "rBtnEmProducao"
        Me.rBtnEmProducao.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnEmProducao.Size = New System.Drawing.Size(298, 45)
        Me.rBtnEmProducao.TabIndex = 12
        Me.rBtnEmProducao.TabStop = True
        Me.rBtnEmProducao.Text = "Em Produção"
        Me.rBtnEmProducao.UseVisualStyleBackColor = True
        '
        'rBtnConfirmado
        '
        Me.rBtnConfirmado.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnConfirmado.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnConfirmado.Location = New System.Drawing.Point(3, 61)
        Me.rBtnConfirmado.Name = "rBtnConfirmado"
        Me.rBtnConfirmado.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnConfirmado.Size = New System.Drawing.Size(298, 45)
        Me.rBtnConfirmado.TabIndex = 11
        Me.rBtnConfirmado.TabStop = True
        Me.rBtnConfirmado.Text = "Confirmado / Aguardando Produção"
        Me.rBtnConfirmado.UseVisualStyleBackColor = True
        '
        'rBtnAguardandoLiberacao
        '
        Me.rBtnAguardandoLiberacao.Dock = System.Windows.Forms.DockStyle.Top
        Me.rBtnAguardandoLiberacao.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rBtnAguardandoLiberacao.Location = New System.Drawing.Point(3, 16)
        Me.rBtnAguardandoLiberacao.Name = "rBtnAguardandoLiberacao"
        Me.rBtnAguardandoLiberacao.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.rBtnAguardandoLiberacao.Size = New System.Drawing.Size(298, 45)
        Me.rBtnAguardandoLiberacao.TabIndex = 10
        Me.rBtnAguardandoLiberacao.TabStop = True
        Me.rBtnAguardandoLiberacao.Text = "Aguardando Liberação"
        Me.rBtnAguardandoLiberacao.UseVisualStyleBackColor = True
        '
        'FrmStatusEntrega
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(377, 315)
        Me.Controls.Add(Me.gbStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmStatusEntrega"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alterar status da entrega"
        Me.gbStatus.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gbStatus As GroupBox
    Friend WithEvents rBtnAguardandoRetirada As RadioButton
    Friend WithEvents rBtnEntregue As RadioButton
    Friend WithEvents rBtnSaiuEntrega As RadioButton
    Friend WithEvents rBtnEmProducao As RadioButton
    Friend WithEvents rBtnConfirmado As RadioButton
    Friend WithEvents rBtnAguardandoLiberacao As RadioButton
End Class
