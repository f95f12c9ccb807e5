<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPesquisa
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
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.cmdProcurar = New System.Windows.Forms.Button()
        Me.grdLista = New System.Windows.Forms.DataGridView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdFechar = New System.Windows.Forms.Button()
        CType(Me.grdLista, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Text1
        '
        Me.Text1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text1.Font = New System.Drawing.Font("Arial", 18.0!)
        Me.Text1.Location = New System.Drawing.Point(12, 12)
        Me.Text1.Name = "Text1"
        Me.Text1.Size = New System.Drawing.Size(620, 35)
        Me.Text1.TabIndex = 0
        '
        'cmdProcurar
        '
        Me.cmdProcurar.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdProcurar.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.cmdProcurar.Location = New System.Drawing.Point(642, 8)
        Me.cmdProcurar.Name = "cmdProcurar"
        Me.cmdProcurar.Size = New System.Drawing.Size(130, 43)
        Me.cmdProcurar.TabIndex = 1
        Me.cmdProcurar.Text = "Procurar"
        '
        'grdLista
        '
        Me.grdLista.AllowUserToAddRows = False
        Me.grdLista.AllowUserToDeleteRows = False
        Me.grdLista.AutoGenerateColumns = False
        Me.grdLista.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdLista.Font = New System.Drawing.Font("Arial", 14.25!)
        Me.grdLista.Location = New System.Drawing.Point(12, 60)
        Me.grdLista.MultiSelect = False
        Me.grdLista.Name = "grdLista"
        Me.grdLista.ReadOnly = True
        Me.grdLista.RowHeadersVisible = False
        Me.grdLista.RowTemplate.Height = 40
        Me.grdLista.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdLista.Size = New System.Drawing.Size(760, 420)
        Me.grdLista.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.cmdOK.Location = New System.Drawing.Point(502, 492)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(130, 56)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmdFechar
        '
        Me.cmdFechar.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdFechar.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold)
        Me.cmdFechar.Location = New System.Drawing.Point(642, 492)
        Me.cmdFechar.Name = "cmdFechar"
        Me.cmdFechar.Size = New System.Drawing.Size(130, 56)
        Me.cmdFechar.TabIndex = 4
        Me.cmdFechar.Text = "Fechar"
        '
        'FrmPesquisa
        '
        Me.CancelButton = Me.cmdFechar
        Me.ClientSize = New System.Drawing.Size(784, 560)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.cmdProcurar)
        Me.Controls.Add(Me.grdLista)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdFechar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPesquisa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pesquisa"
        CType(Me.grdLista, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdProcurar As System.Windows.Forms.Button
    Friend WithEvents grdLista As System.Windows.Forms.DataGridView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdFechar As System.Windows.Forms.Button
End Class
