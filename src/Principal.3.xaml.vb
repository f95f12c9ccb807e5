Partial Public Class PrincipalWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector

    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/TouchTerminalVenda;component/principal.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Looks up an event handler by method name on this window instance.
    ''' Delegate.CreateDelegate throws ArgumentException when no method of that name fits the
    ''' delegate type, so renaming a handler method fails at run time, not at build time.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function

    ''' <summary>
    ''' Application.LoadComponent calls this once for each element in principal.xaml that has a
    ''' name or an event handler. Each id must match the one in the markup, or fields and
    ''' handlers end up on the wrong element. Every branch returns at once, so exactly one
    ''' branch runs per call. The same method also serves IStyleConnector.Connect, which is how
    ''' elements created from styles or templates receive their handlers.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect, System.Windows.Markup.IStyleConnector.Connect
        ' Every CType below throws InvalidCastException if the element type in the markup
        ' stops matching the field type.
        If (connectionId = 1) Then
            ' Id 1 is the window itself, so Principal ends up referring to Me.
            Me.Principal = CType(target, PrincipalWindow)
            Return
        End If
        If (connectionId = 20) Then
            Me.myGrid = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 21) Then
            Me.GridPrincipal = CType(target, System.Windows.Controls.Grid)
            ' MouseDown is a bubbling routed event, so this handler also sees presses on child
            ' elements of the grid that do not mark the event handled.
            AddHandler Me.GridPrincipal.MouseDown, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.GridPrincipal_MouseDown)
            Return
        End If
        If (connectionId = 22) Then
            Me.ListBox1 = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 23) Then
            Me.lblTituloMesas = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 24) Then
            Me.lblTituloMesasOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 25) Then
            Me.ListBoxItens = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.dpPaginacao = CType(target, System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 27) Then
            Me.btFirst = CType(target, System.Windows.Controls.Button)
            ' Each pager button gets its own Click handler, so adding a pager button means
            ' adding both a field assignment and a handler here.
            AddHandler Me.btFirst.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtFirst_Click)
            Return
        End If
        If (connectionId = 28) Then
            ' This Border is stored in no field and only gets the hover pair. Every Border
            ' handed in with this id receives the same two handlers, for example one per
            ' template use. The handlers therefore have to take the element from sender.
            AddHandler CType(target, System.Windows.Controls.Border).MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnEnter)
            AddHandler CType(target, System.Windows.Controls.Border).MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnLeave)
            Return
        End If
        If (connectionId = 29) Then
            Me.btPrevious = CType(target, System.Windows.Controls.Button)
            AddHandler Me.btPrevious.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtPrevious_Click)
            Return
        End If
        If (connectionId = 30) Then
            ' Same hover pair as id 28, for the Border next to btPrevious.
            AddHandler CType(target, System.Windows.Controls.Border).MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnEnter)
            AddHandler CType(target, System.Windows.Controls.Border).MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnLeave)
            Return
        End If
        If (connectionId = 31) Then
            Me.lblPagina = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 32) Then
            Me.lblPaginaOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 33) Then
            Me.btNext = CType(target, System.Windows.Controls.Button)
            AddHandler Me.btNext.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtNext_Click)
            Return
        End If
        If (connectionId = 34) Then
            ' Same hover pair as id 28, for the Border next to btNext.
            AddHandler CType(target, System.Windows.Controls.Border).MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnEnter)
            AddHandler CType(target, System.Windows.Controls.Border).MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnLeave)
            Return
        End If
        If (connectionId = 35) Then
            Me.btLast = CType(target, System.Windows.Controls.Button)
            AddHandler Me.btLast.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtLast_Click)
            Return
        End If
        If (connectionId = 36) Then
            ' Same hover pair as id 28, for the Border next to btLast.
            AddHandler CType(target, System.Windows.Controls.Border).MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnEnter)
            AddHandler CType(target, System.Windows.Controls.Border).MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundListBoxItemOnLeave)
            Return
        End If
        If (connectionId = 37) Then
            Me.lblComandaNumero = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 38) Then
            Me.lblComandaNumeroOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 39) Then
            Me.lblMesa = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 40) Then
            Me.lblMesaOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 41) Then
            Me.lblTotal = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 42) Then
            Me.lblTotalOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 43) Then
            Me.lblCliente = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 44) Then
            Me.lblClienteOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 45) Then
            Me.lblTimer = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 46) Then
            Me.StackPanel6 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 47) Then
            ' cmdNumero, the keypad buttons and cmdIniciar, cmdFechar and cmdMesas get no
            ' AddHandler here. Any click handling for them comes only through Handles clauses
            ' on these WithEvents fields or from code outside this method.
            Me.cmdNumero = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 48) Then
            Me.cmdNumeroOutLine = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 49) Then
            Me.StackPanel2 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 50) Then
            Me.cmdNum1 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 51) Then
            Me.cmdNum2 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 52) Then
            Me.cmdNum3 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 53) Then
            Me.cmdNum4 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 54) Then
            Me.StackPanel3 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 55) Then
            Me.cmdNum5 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 56) Then
            Me.cmdNum6 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 57) Then
            Me.cmdNum7 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 58) Then
            Me.cmdNum8 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 59) Then
            Me.StackPanel4 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 60) Then
            Me.cmdNum9 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 61) Then
            Me.cmdNum0 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 62) Then
            ' cmdNumX is wired like the digit keys, so nothing here sets it apart from them.
            Me.cmdNumX = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 63) Then
            Me.cmdIniciar = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 64) Then
            Me.cmdFechar = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 65) Then
            Me.cmdMesas = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 66) Then
            ' cmdMenu is a ToggleButton, so IsChecked has already flipped by the time Click is
            ' raised. CmdMenu_Click sees the new state.
            Me.cmdMenu = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdMenu.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdMenu_Click)
            Return
        End If
        If (connectionId = 67) Then
            ' PopupMenu gets a field but no handler, so anything that opens or closes it has
            ' to act through this field or through markup.
            Me.PopupMenu = CType(target, System.Windows.Controls.Primitives.Popup)
            Return
        End If
        If (connectionId = 68) Then
            Me.cmdTelaEntrega = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdTelaEntrega.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdTelaEntrega_Click)
            ' All side menu entries share MudaCorBackgroundItemMenuOnEnter and OnLeave. Those
            ' handlers must tell the entries apart by sender. A new menu entry needs both
            ' handlers added here to get the same hover behavior as the others.
            AddHandler Me.cmdTelaEntrega.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdTelaEntrega.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 69) Then
            ' The image field name uses cmdTeleEntrega while its button is cmdTelaEntrega.
            ' Search for both spellings when renaming.
            Me.cmdTeleEntregaImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 70) Then
            Me.vemBuscarRetirar = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.vemBuscarRetirar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.VemBuscarRetirar_Click)
            AddHandler Me.vemBuscarRetirar.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.vemBuscarRetirar.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 71) Then
            ' cmdRetirarVemBuscar holds an Image, not a button. The clickable element for this
            ' entry is vemBuscarRetirar.
            Me.cmdRetirarVemBuscar = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 72) Then
            Me.telaPesquisar = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaPesquisar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaPesquisar_Click)
            AddHandler Me.telaPesquisar.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaPesquisar.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 73) Then
            Me.cmdPesquisar = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 74) Then
            Me.telaProducao = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaProducao.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaProducao_Click)
            AddHandler Me.telaProducao.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaProducao.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 75) Then
            Me.cmdProducaoImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 76) Then
            Me.telaBalcao = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaBalcao.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaBalcao_Click)
            AddHandler Me.telaBalcao.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaBalcao.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 77) Then
            Me.cmdBalcaoImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 78) Then
            ' telaBalcao2 is a separate entry from telaBalcao, with its own Click handler
            ' TelaBalcao2_Click and its own image.
            Me.telaBalcao2 = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaBalcao2.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaBalcao2_Click)
            AddHandler Me.telaBalcao2.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaBalcao2.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 79) Then
            Me.cmdBalcao2Image = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 80) Then
            Me.telaEntregue = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaEntregue.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaEntregue_Click)
            AddHandler Me.telaEntregue.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaEntregue.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 81) Then
            Me.cmdEntregueImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 82) Then
            Me.telaTelevisao = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.telaTelevisao.Click, New System.Windows.RoutedEventHandler(AddressOf Me.TelaTelevisao_Click)
            AddHandler Me.telaTelevisao.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.telaTelevisao.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 83) Then
            Me.cmdTelevisaoImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 84) Then
            Me.menuConfig = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.menuConfig.Click, New System.Windows.RoutedEventHandler(AddressOf Me.MenuConfig_Click)
            AddHandler Me.menuConfig.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.menuConfig.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 85) Then
            Me.cmdMenuConfigImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 86) Then
            ' Cancelling a tab is a side menu ToggleButton like the others, so it follows the
            ' same toggle-then-Click order as cmdMenu.
            Me.cmdCancelarComanda = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdCancelarComanda.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdCancelarComanda_Click)
            AddHandler Me.cmdCancelarComanda.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdCancelarComanda.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 87) Then
            Me.cmdCancelarComandaImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 88) Then
            Me.cmdBalanca = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdBalanca.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdBalanca_Click)
            AddHandler Me.cmdBalanca.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdBalanca.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 89) Then
            Me.cmdBalancaImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 90) Then
            Me.cmdReservas = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdReservas.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdReservas_Click)
            AddHandler Me.cmdReservas.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdReservas.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 91) Then
            Me.cmdReservasImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 92) Then
            ' cmdSair sits in the side menu and shares its hover handlers, like every other
            ' entry.
            Me.cmdSair = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdSair.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdSair_Click)
            AddHandler Me.cmdSair.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdSair.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 93) Then
            Me.cmdSairImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 94) Then
            Me.cmdInternet = CType(target, System.Windows.Controls.Primitives.ToggleButton)
            AddHandler Me.cmdInternet.Click, New System.Windows.RoutedEventHandler(AddressOf Me.CmdInternet_Click)
            AddHandler Me.cmdInternet.MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnEnter)
            AddHandler Me.cmdInternet.MouseLeave, New System.Windows.Input.MouseEventHandler(AddressOf Me.MudaCorBackgroundItemMenuOnLeave)
            Return
        End If
        If (connectionId = 95) Then
            Me.cmdInternetImage = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 96) Then
            ' cmdPDV and cmdItens get fields only, so their clicks depend on Handles clauses
            ' or on code elsewhere.
            Me.cmdPDV = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 97) Then
            Me.cmdItens = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 98) Then
            ' ListBoxComandaItens, ListBox1 and ListBoxItens are three separate lists. Code
            ' that fills one does not touch the others.
            Me.ListBoxComandaItens = CType(target, System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 99) Then
            ' txtFocus is a plain TextBox field with no handler attached here.
            Me.txtFocus = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 100) Then
            ' The barcode box gets no handler here, so reading scanned input relies on Handles
            ' clauses on this WithEvents field.
            Me.txtProdutoBarra = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 101) Then
            Me.lblBarra = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 102) Then
            Me.textoBarra = CType(target, TouchTerminalVenda.CustomXaml.OutlinedText)
            Return
        End If
        If (connectionId = 103) Then
            ' Toast.Toast is the type from the Toast namespace. The cast fails if the markup
            ' places a different control under this id.
            Me.myToast = CType(target, Toast.Toast)
            Return
        End If
        ' Any id not matched above ends here and sets _contentLoaded. A later
        ' InitializeComponent call then returns at once, and LoadComponent does not run a
        ' second time on this window.
        Me._contentLoaded = True
    End Sub

End Class
