' Declares a Windows Forms form's controls and private state. The grid, combo boxes, buttons and
' text boxes cover a record with document, address, phone, notes and delivery data. Dispose
' releases the components container before the base form's own cleanup. Every control field is
' WithEvents, so handler methods elsewhere in the class can bind to it with Handles clauses. A few
' private fields and one Recordset hold working state for the form's lifetime.
Imports CentralCompumate.Net
Imports Namtuk

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmCliente
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the components container throws.
        Try
            ' Components are released only on explicit disposal; during finalization (disposing
            ' False) they are skipped. The null check covers a form that never created a
            ' container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new control to any WithEvents field detaches its Handles-bound handlers from the
    ''' old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents txtCodigo As TextBoxEx.TextBoxEx
    Friend WithEvents cmdLista As Namtuk.MyCommandButtonNET
    Friend WithEvents txtNome As TextBoxEx.TextBoxEx
    Friend WithEvents gbDados As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDocumento As TextBoxEx.TextBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents txtRG As TextBoxEx.TextBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtBairro As TextBoxEx.TextBoxEx
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEndereco As TextBoxEx.TextBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdListaCEP As Namtuk.MyCommandButtonNET
    Friend WithEvents txtCEP As TextBoxEx.TextBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUF As TextBoxEx.TextBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtNomeCidade As TextBoxEx.TextBoxEx
    Friend WithEvents cmdListaCidade As Namtuk.MyCommandButtonNET
    Friend WithEvents txtCidade As TextBoxEx.TextBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LabelCEP As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtNumeroEndereco As TextBoxEx.TextBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtNomePais As TextBoxEx.TextBoxEx
    Friend WithEvents cmdListaPais As Namtuk.MyCommandButtonNET
    Friend WithEvents txtPais As TextBoxEx.TextBoxEx
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents txtOBS As System.Windows.Forms.TextBox
    Friend WithEvents lblOBS As System.Windows.Forms.Label
    Friend WithEvents txtReferencia As TextBoxEx.TextBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtFone As TextBoxEx.TextBoxEx
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtHoraEntrega2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtHoraEntrega As TextBoxEx.TextBoxEx
    Friend WithEvents cmdAdicionarEndereco As Namtuk.MyCommandButtonNET
    Friend WithEvents cmbEnderecoEntrega As ComboBox
    Friend WithEvents cmbEndereco As ComboBox
    Friend WithEvents cmbEnderecoEntregaCODIGO As System.Windows.Forms.ComboBox
    Friend WithEvents cmdExcluir As Namtuk.MyCommandButtonNET
    Friend WithEvents cmdAlterar As Namtuk.MyCommandButtonNET
    Friend WithEvents lblEnderecoEntrega As Label
    Friend WithEvents cmdMenosComanda As Namtuk.MyCommandButtonNET
    Friend WithEvents cmdMaisComanda As Namtuk.MyCommandButtonNET
    Friend WithEvents txtComanda As TextBoxEx.TextBoxEx
    Friend WithEvents Label16 As Label

    ''' <summary>
    ''' Starts as an empty string, so it is never Nothing before the rest of the class assigns it.
    ''' </summary>
    Dim fTipo As String = ""

    ''' <summary>
    ''' Both codes start at 0 and fAtivo at False until the rest of the class sets them.
    ''' </summary>
    Dim fCodigoAnt As Long
    Dim fCodigo As Long
    Dim fAtivo As Boolean

    ''' <summary>
    ''' ReadOnly fixes the reference only. The same Recordset instance lasts as long as the form,
    ''' while its contents can still change.
    ''' </summary>
    ReadOnly fTblCadastro As New Recordset

    ''' <summary>
    ''' Public field, so code outside the form can set or read it directly with no property logic in
    ''' between.
    ''' </summary>
    Public pbVemBuscar As Boolean

    ''' <summary>
    ''' Both flags default to False.
    ''' </summary>
    Dim fOSK As Boolean
    Dim fUtilizarTecladoVirtual As Boolean

    ''' <summary>
    ''' The constructor only calls InitializeComponent and sets no other state.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
