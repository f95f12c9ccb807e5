''' <summary>
''' The sales screen (PrincipalWindow) as the rest of the program reaches it, and the closing of its
''' comanda. WPF types: like ModuloWPF, this module stays apart from the plain ones (Mono).
''' </summary>
Module ModuloVenda

    ''' <summary>The sales screen, once open.</summary>
    Public pbFormPrincipal As PrincipalWindow

    ''' <summary>The product search of the sales screen, while open.</summary>
    Public frmVendaPesquisaClasse As FrmVendaPesquisa

    ''' <summary>Forgets the customer of the comanda shown, and takes its name off the sales screen.</summary>
    Public Sub LimpaNomeCliente()
        glCliente = 0
        pbFormPrincipal.lblClienteOutLine.Text = ""
        pbFormPrincipal.lblClienteOutLine.Visibility = System.Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Closes the comanda open on the sales screen. A delivery or pickup order first takes its delivery
    ''' details (DeliveryOrderWindow); a comanda of the tables takes its table, where one is required
    ''' only at closing, and the utensils to send (UtensiliosWindow). Cancel in those windows leaves the
    ''' comanda open. Then its new items go to the printers of their sectors, the comanda is closed and
    ''' the screen is cleared for the next one.
    ''' </summary>
    Public Sub FecharComanda()
        If pbComanda = 0 Then Exit Sub

        ' DeliveryOrderWindow clears these on OK; the tickets still need them.
        Dim lComandaTeleEntrega As Double = pbComandaTeleEntrega
        Dim lComandaVemBuscar As Double = pbComandaVemBuscar

        If pbComandaTeleEntrega > 0 Or pbComandaVemBuscar > 0 Then
            GravaComandaTeleEntregaVemBuscar()
            glTeleEntregaVoltarSemFinalizar = False
            Dim lTeleEntrega As New DeliveryOrderWindow With {.Owner = pbFormPrincipal}
            lTeleEntrega.ShowDialog()
            If glTeleEntregaVoltarSemFinalizar Then Exit Sub
        Else
            If glMesaObrigatorio And glMesaObrigatorioNoFechamento And pbMesa = 0 Then
                pbMesa = Val(glCommander.SoNumeros(ExibeMensagemInputBox("Digite o nº da Mesa da comanda " & pbComanda & ":", ""), "0"))
                If pbMesa = 0 Then
                    ExibeMensagem("Mesa obrigatório!", DialogTypes.TipoMensagemMSGBOX.OK, DialogTypes.TipoMensagemIconeMSGBOX.Alerta)
                    Exit Sub
                End If
            End If

            glListUtensilioSetor.Clear()
            Dim lUtensilios As New Recordset
            lUtensilios.OpenService("SELECT Nome FROM TouchUtensilios", "TouchUtensilios", "GERAL", False, True, 0)
            If Not lUtensilios.EOF Then
                glUtensiliosVoltarSemFinalizar = False
                Dim lTelaUtensilios As New UtensiliosWindow With {.Owner = pbFormPrincipal}
                lTelaUtensilios.ShowDialog()
                If glUtensiliosVoltarSemFinalizar Then Exit Sub
            End If
        End If

        Imprimir_Comanda_Setor_TCPIP(pbComanda, lComandaTeleEntrega, "0", lComandaVemBuscar)
        EncerraComanda(pbComanda, pbMesa)

        pbComanda = 0
        pbMesa = 0
        pbComandaTeleEntrega = 0
        pbComandaVemBuscar = 0
        pbClienteComandaTeleEntregaVemBuscar = 0
        pbNomeVemBuscarTeleEntrega = ""
        pbFormPrincipal.SetComanda(0, True)
        LimpaNomeCliente()
        pbFormPrincipal.AtualizaTotal()
        pbFormPrincipal.AtualizaItens()
    End Sub

End Module
