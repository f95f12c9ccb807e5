Imports System.Windows.Controls

Partial Public Class PrincipalWindow
    Inherits System.Windows.Window

    Private _selectedListBoxItem As ListBoxItem
    Private fCategoria As Double

#Region "TRATAMENTO EVENTO TOGGLE BUTTON"
    Private fToggleButton As Border
    Private fTxtCategoria As TextBlock

    Private fToggleButtonItemComanda As Border
    Private fTxtItemComanda As String

    Private fToggleButtonMesas As Border
    Private fTxtMesas As String
#End Region

#Region "ABRIR TELAS ADICIONAIS"
    Private fTelaAdicionaisAberta As Boolean
#End Region

#Region "TIMER7"
    Private fTempoTimerComandas As Integer
    Private fTempoTimerAtual As Integer
#End Region


#Region "PÁGINAS"
#End Region

#Region "POPUP MENU"
    ''' <summary>
    ''' With WithEvents, methods of this class attach to these objects' events through Handles
    ''' clauses. Assigning a new object moves those handlers to it, and assigning Nothing detaches
    ''' them.
    ''' </summary>
    Friend WithEvents Principal As PrincipalWindow
    Friend WithEvents myGrid As Grid
    Friend WithEvents GridPrincipal As System.Windows.Controls.Grid

    Friend WithEvents ListBox1 As System.Windows.Controls.ListBox
    Friend WithEvents lblTituloMesas As System.Windows.Controls.Label
    Friend WithEvents lblTituloMesasOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents ListBoxItens As System.Windows.Controls.ListBox
    Friend WithEvents dpPaginacao As System.Windows.Controls.DockPanel
    Friend WithEvents btFirst As System.Windows.Controls.Button
    Friend WithEvents btPrevious As System.Windows.Controls.Button
    Friend WithEvents lblPagina As System.Windows.Controls.Label
    Friend WithEvents lblPaginaOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents btNext As System.Windows.Controls.Button
    Friend WithEvents btLast As System.Windows.Controls.Button

    Friend WithEvents lblComandaNumero As System.Windows.Controls.Label
    Friend WithEvents lblComandaNumeroOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents lblMesa As System.Windows.Controls.Label
    Friend WithEvents lblMesaOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents lblTotal As System.Windows.Controls.Label
    Friend WithEvents lblTotalOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents lblCliente As System.Windows.Controls.Label
    Friend WithEvents lblClienteOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents lblTimer As TouchTerminalVenda.CustomXaml.OutlinedText

    Friend WithEvents StackPanel6 As System.Windows.Controls.StackPanel
    Friend WithEvents cmdNumero As System.Windows.Controls.Button
    Friend WithEvents cmdNumeroOutLine As TouchTerminalVenda.CustomXaml.OutlinedText
    Friend WithEvents StackPanel2 As System.Windows.Controls.StackPanel
    Friend WithEvents cmdNum1 As System.Windows.Controls.Button
    Friend WithEvents cmdNum2 As System.Windows.Controls.Button
    Friend WithEvents cmdNum3 As System.Windows.Controls.Button
    Friend WithEvents cmdNum4 As System.Windows.Controls.Button
    Friend WithEvents StackPanel3 As System.Windows.Controls.StackPanel
    Friend WithEvents cmdNum5 As System.Windows.Controls.Button
    Friend WithEvents cmdNum6 As System.Windows.Controls.Button
    Friend WithEvents cmdNum7 As System.Windows.Controls.Button
    Friend WithEvents cmdNum8 As System.Windows.Controls.Button
    Friend WithEvents StackPanel4 As System.Windows.Controls.StackPanel
    Friend WithEvents cmdNum9 As System.Windows.Controls.Button
    Friend WithEvents cmdNum0 As System.Windows.Controls.Button
    Friend WithEvents cmdNumX As System.Windows.Controls.Button
    Friend WithEvents cmdIniciar As System.Windows.Controls.Button
    Friend WithEvents cmdFechar As System.Windows.Controls.Button
    Friend WithEvents cmdMesas As System.Windows.Controls.Button


    ''' <summary>
    ''' A ToggleButton keeps its IsChecked state after a click and stays checked until clicked again
    ''' or reset in code. That applies to every menu button declared below.
    ''' </summary>
    Friend WithEvents cmdMenu As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents PopupMenu As System.Windows.Controls.Primitives.Popup


    Friend WithEvents cmdTelaEntrega As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdTeleEntregaImage As System.Windows.Controls.Image
    Friend WithEvents vemBuscarRetirar As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdRetirarVemBuscar As System.Windows.Controls.Image
    Friend WithEvents telaPesquisar As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdPesquisar As System.Windows.Controls.Image
    Friend WithEvents telaProducao As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdProducaoImage As System.Windows.Controls.Image
    Friend WithEvents telaBalcao As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdBalcaoImage As System.Windows.Controls.Image
    Friend WithEvents telaBalcao2 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdBalcao2Image As System.Windows.Controls.Image
    Friend WithEvents telaEntregue As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdEntregueImage As System.Windows.Controls.Image
    Friend WithEvents telaTelevisao As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdTelevisaoImage As System.Windows.Controls.Image
    Friend WithEvents menuConfig As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdMenuConfigImage As System.Windows.Controls.Image
    Friend WithEvents cmdCancelarComanda As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdCancelarComandaImage As System.Windows.Controls.Image
    Friend WithEvents cmdBalanca As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdBalancaImage As System.Windows.Controls.Image
    Friend WithEvents cmdReservas As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdReservasImage As System.Windows.Controls.Image
    Friend WithEvents cmdSair As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdSairImage As System.Windows.Controls.Image
    Friend WithEvents cmdInternet As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cmdInternetImage As System.Windows.Controls.Image

    Friend WithEvents cmdPDV As System.Windows.Controls.Button
    Friend WithEvents cmdItens As System.Windows.Controls.Button
    Friend WithEvents ListBoxComandaItens As System.Windows.Controls.ListBox
    ''' <summary>
    ''' This field and txtProdutoBarra are ordinary TextBoxes. Keyboard input goes only to whichever
    ''' one holds focus.
    ''' </summary>
    Friend WithEvents txtFocus As System.Windows.Controls.TextBox
    Friend WithEvents txtProdutoBarra As System.Windows.Controls.TextBox
    Friend WithEvents lblBarra As System.Windows.Controls.Button
    Friend WithEvents textoBarra As TouchTerminalVenda.CustomXaml.OutlinedText
#End Region

#Region "TOAST"
    Friend WithEvents myToast As Toast.Toast
#End Region

End Class
