Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' The globals of WPF types and the helpers that build WPF objects. They stay out of Module1,
''' which must load where WPF is not there (Mono).
''' </summary>
Module ModuloWPF

    Public glFontFillColor As SolidColorBrush
    Public glFontStrokeColor As SolidColorBrush

    ''' <summary>The skin images of the screens, as ImageBrush, by the index CarregaImagens gives them.</summary>
    Public pbVetImagensTelaPrincipal As New List(Of Object)

    Public Enum ObjBotoesVetImagens
        BtPrincipalNum0 = 3
        BtPrincipalNum1 = 4
        BtPrincipalNum2 = 5
        BtPrincipalNum3 = 6
        BtPrincipalNum4 = 7
        BtPrincipalNum5 = 8
        BtPrincipalNum6 = 9
        BtPrincipalNum7 = 10
        BtPrincipalNum8 = 11
        BtPrincipalNum9 = 12
        BtPrincipalBtOK = 18
        BtPrincipalCancelaPeso = 19
        BtPrincipalBtNumVirgula = 37
        BtPrincipalNumX60 = 38
        BtPrincipalFundoTela = 39
    End Enum

    ' The file under <glCommander.Path>\Skin of each index; "" where no screen uses the index.
    Private ReadOnly fImagensTelaPrincipal As String() = {
        "Botoes\cmdIniciar.png",                            ' 0  Iniciar, no comanda open
        "Botoes\cmdFechar.png",                             ' 1  Fechar, comanda open
        "Botoes\cmdItens.png",                              ' 2  Itens, comanda open
        "Botoes\cmdNum0.png",                               ' 3  keypad 0 ... 9
        "Botoes\cmdNum1.png",
        "Botoes\cmdNum2.png",
        "Botoes\cmdNum3.png",
        "Botoes\cmdNum4.png",
        "Botoes\cmdNum5.png",
        "Botoes\cmdNum6.png",
        "Botoes\cmdNum7.png",
        "Botoes\cmdNum8.png",
        "Botoes\cmdNum9.png",                               ' 12
        "Botoes\cmdNumX.png",                               ' 13
        "BackgroundJanela\BackgroundPrincipal1024.png",     ' 14 sales screen
        "BackgroundJanela\BackgroundComandaMesa.png",       ' 15
        "",                                                 ' 16
        "",                                                 ' 17
        "Botoes\cmdOK.png",                                 ' 18
        "Botoes\cmdCancelar.png",                           ' 19
        "BackgroundJanela\BackgroundMensagem.png",          ' 20 input box
        "Botoes\close.png",                                 ' 21 comanda items: close
        "",                                                 ' 22
        "",                                                 ' 23
        "",                                                 ' 24
        "Botoes\cmdDeletar.png",                            ' 25 comanda items: delete
        "Botoes\cmdOrdenarNome.png",                        ' 26 sort by name: off, up, down
        "Botoes\cmdOrdenarNomeCrescente.png",
        "Botoes\cmdOrdenarNomeDecrescente.png",
        "Botoes\cmdOrdenarInclusao.png",                    ' 29 sort by entry: off, up, down
        "Botoes\cmdOrdenarInclusaoCrescente.png",
        "Botoes\cmdOrdenarInclusaoDecrescente.png",
        "BackgroundJanela\BackgroundComandaItens1024.png",  ' 32
        "",                                                 ' 33
        "",                                                 ' 34
        "Botoes\cmdBarraFoco.png",                          ' 35 barcode field: focused, not
        "Botoes\cmdBarra.png",
        "Botoes\cmdNumVirgula.png",                         ' 37
        "Botoes\cmdNumX60.png",                             ' 38
        "BackgroundJanela\BackgroundProdutoBalanca.png",    ' 39
        "",                                                 ' 40
        "BackgroundJanela\BackgroundProducao.png",          ' 41
        "",                                                 ' 42
        "Botoes\cmdMesas.png",                              ' 43
        "Botoes\close.png",                                 ' 44 extras: close
        "",                                                 ' 45
        "BackgroundJanela\BackgroundItensAdicionais.png",   ' 46
        "BackgroundJanela\BackgroundPrincipal1366.png",     ' 47
        "BackgroundJanela\BackgroundPrincipal1920.png",     ' 48
        "BackgroundJanela\BackgroundComandaItens1366.png",  ' 49
        "BackgroundJanela\BackgroundComandaItens1920.png",  ' 50
        "BackgroundJanela\BackgroundPrincipal1600.png",     ' 51
        "BackgroundJanela\BackgroundComandaItens1600.png",  ' 52
        "Botoes\cmdMenu.png",                               ' 53
        "BackgroundJanela\BackgroundFundoBranco.png",       ' 54 dialogs
        "BackgroundJanela\BackgroundTV.png",                ' 55
        "BackgroundJanela\BackgroundProdutoBalancaPeso.png", ' 56
        "Botoes\cmdMainWindow-PDVRoxo.png",                 ' 57
        "",                                                 ' 58
        "",                                                 ' 59
        "Botoes\cmdIniciarDesabilitado.png",                ' 60 Iniciar, comanda open
        "Botoes\cmdFecharDesabilitado.png",                 ' 61 Fechar, no comanda open
        "Botoes\cmdItensDesabilitado.png",                  ' 62 Itens, no comanda open
        "Botoes\cmdDown.png",                               ' 63
        "Botoes\cmdUp.png"                                  ' 64
    }

    ''' <summary>
    ''' Fills pbVetImagensTelaPrincipal with the skin images. An image whose file is missing is a
    ''' blank (transparent) placeholder.
    ''' </summary>
    Public Sub CarregaImagens()
        pbVetImagensTelaPrincipal.Clear()
        For Each lImagem As String In fImagensTelaPrincipal
            Dim lArquivo As String = glCommander.Path & "\Skin\" & lImagem
            If lImagem <> "" AndAlso IO.File.Exists(lArquivo) Then
                pbVetImagensTelaPrincipal.Add(New ImageBrush(New BitmapImage(New Uri(lArquivo))))
            Else
                pbVetImagensTelaPrincipal.Add(New ImageBrush(BitmapSource.Create(1, 1, 96, 96, PixelFormats.Bgra32, Nothing, New Byte(3) {}, 4)))
            End If
        Next
    End Sub

    ''' <summary>Asks for a text in MessageInputDialog; returns what was typed ("" on Escape).</summary>
    Public Function ExibeMensagemInputBox(byMensagem As String, byValorTexto As String) As String
        Dim lDialogo As New MessageInputDialog With {.pbMensagemINPUTBOX = byMensagem, .pbValorTexto = byValorTexto}
        lDialogo.ShowDialog()
        Return lDialogo.fRetorno
    End Function

    ''' <summary>The open MesaItens window, where FrmStatusEntrega shows its notice.</summary>
    Public pbFormMesaItens As MesaItens

    ''' <summary>
    ''' For the counter screens: byCarrega loads byTela when it opens and every 5 seconds while it
    ''' is open; Escape closes it.
    ''' </summary>
    Public Sub AtualizaTelaBalcao(byTela As System.Windows.Window, byCarrega As Action)
        Dim lTimer As New System.Windows.Threading.DispatcherTimer With {.Interval = New TimeSpan(0, 0, 5)}

        AddHandler lTimer.Tick, Sub() byCarrega()
        AddHandler byTela.Loaded, Sub()
                                      byCarrega()
                                      lTimer.Start()
                                  End Sub
        AddHandler byTela.Closed, Sub() lTimer.Stop()
        AddHandler byTela.KeyDown, Sub(sender As Object, e As System.Windows.Input.KeyEventArgs)
                                       If e.Key = System.Windows.Input.Key.Escape Then byTela.Close()
                                   End Sub
    End Sub

End Module
