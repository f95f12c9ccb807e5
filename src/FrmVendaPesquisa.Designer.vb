<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVendaPesquisa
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblPesquisa = New System.Windows.Forms.Label()
        Me.txtPesquisa = New System.Windows.Forms.TextBox()
        Me.grdProdutos = New System.Windows.Forms.DataGridView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdFechar = New System.Windows.Forms.Button()
        CType(Me.grdProdutos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPesquisa
        '
        Me.lblPesquisa.AutoSize = True
        Me.lblPesquisa.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lblPesquisa.Location = New System.Drawing.Point(12, 18)
        Me.lblPesquisa.Name = "lblPesquisa"
        Me.lblPesquisa.Text = "Produto:"
        '
        'txtPesquisa
        '
        Me.txtPesquisa.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtPesquisa.Font = New System.Drawing.Font("Arial", 18.0!)
        Me.txtPesquisa.Location = New System.Drawing.Point(110, 12)
        Me.txtPesquisa.Name = "txtPesquisa"
        Me.txtPesquisa.Size = New System.Drawing.Size(662, 35)
        Me.txtPesquisa.TabIndex = 0
        '
        'grdProdutos
        '
        Me.grdProdutos.AllowUserToAddRows = False
        Me.grdProdutos.AllowUserToDeleteRows = False
        Me.grdProdutos.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdProdutos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdProdutos.Font = New System.Drawing.Font("Arial", 14.25!)
        Me.grdProdutos.Location = New System.Drawing.Point(12, 60)
        Me.grdProdutos.MultiSelect = False
        Me.grdProdutos.Name = "grdProdutos"
        Me.grdProdutos.ReadOnly = True
        Me.grdProdutos.RowHeadersVisible = False
        Me.grdProdutos.RowTemplate.Height = 40
        Me.grdProdutos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdProdutos.Size = New System.Drawing.Size(760, 420)
        Me.grdProdutos.TabIndex = 1
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.cmdOK.Location = New System.Drawing.Point(502, 492)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(130, 56)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "Incluir"
        '
        'cmdFechar
        '
        Me.cmdFechar.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdFechar.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.cmdFechar.Location = New System.Drawing.Point(642, 492)
        Me.cmdFechar.Name = "cmdFechar"
        Me.cmdFechar.Size = New System.Drawing.Size(130, 56)
        Me.cmdFechar.TabIndex = 3
        Me.cmdFechar.Text = "Fechar"
        '
        'FrmVendaPesquisa
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdFechar
        Me.ClientSize = New System.Drawing.Size(784, 560)
        Me.Controls.Add(Me.lblPesquisa)
        Me.Controls.Add(Me.txtPesquisa)
        Me.Controls.Add(Me.grdProdutos)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdFechar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVendaPesquisa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pesquisa de Produtos"
        CType(Me.grdProdutos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPesquisa As System.Windows.Forms.Label
    Friend WithEvents txtPesquisa As System.Windows.Forms.TextBox
    Friend WithEvents grdProdutos As System.Windows.Forms.DataGridView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdFechar As System.Windows.Forms.Button
End Class
