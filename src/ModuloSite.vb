Module ModuloSite
    Private WithEvents TimerRefreshTimeSomSite As New System.Windows.Threading.DispatcherTimer

    Public Sub AceitarPedidoAutomatico()
        Dim Rst As New CentralCompumate.Net.Recordset
        Dim Sql As String

        Sql = "SELECT DISTINCT Tele.ComandaTeleEntrega AS Comanda FROM ComandaTeleEntrega AS Tele
                      INNER JOIN Comanda ON Comanda.Comanda = Tele.ComandaTeleEntrega
                      WHERE Status = 0 AND Origem = 1 AND Encerrada = 0"

        OpenService(Rst, Sql, "ComandaTeleEntrega", "GERAL", False, True, 0)

        If Not Rst.EOF Then
            IniciaSomBackGroundPedidoSite()
            PlayBackgroundSoundFile("toque.wav", AudioPlayMode.BackgroundLoop, 3)
        End If

        While Not Rst.EOF
            If Rst("Comanda") > 0 Then
                AceitarPedido(Rst("Comanda"))

                Threading.Thread.Sleep(1000)
            End If
            Rst.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Confirms the website order byComanda: the order is confirmed (StatusPedido 20) with the
    ''' usual preparation time, its kitchen tickets are printed and its items are closed and sent
    ''' (Status 20). The automatic acceptance and SiteItens both confirm through here.
    ''' </summary>
    Public Sub AceitarPedido(byComanda As Double)
        Dim RstAtualiza As New CentralCompumate.Net.Recordset

        'Se não sair a porcaria do pedido muda pra não dar erro no visual cliente
        RstAtualiza.Clear()
        RstAtualiza.Add("StatusPedido", 20, CentralCompumate.Net.Recordset.TP.Integer)
        RstAtualiza.Add("TempoPedido", glTempoMedioProducao, CentralCompumate.Net.Recordset.TP.Integer)
        RstAtualiza.Add("QtdeTeleEntrega", 1, CentralCompumate.Net.Recordset.TP.Integer)
        glCommander.AtribuirDataOperador(RstAtualiza)

        Service.ExecuteService("UPDATE ComandaTeleEntrega " & RstAtualiza.Update(False) & " WHERE ComandateleEntrega = " & byComanda, "GERAL", Guid.NewGuid, False, True)

        Dim tipoComanda As New ComandaTipo
        tipoComanda.TeleEntrega = byComanda
        tipoComanda.VemBuscar = 0

        If glImprimirComandaTCPIP Then
            Imprimir_Comanda_Setor_TCPIP(byComanda, byComanda, 0, False, 0)
        End If

        RstAtualiza.Clear()
        RstAtualiza.Add("Encerrada", 1, CentralCompumate.Net.Recordset.TP.Char)
        RstAtualiza.Add("Enviado", 1, CentralCompumate.Net.Recordset.TP.Char)
        RstAtualiza.Add("Status", 20, CentralCompumate.Net.Recordset.TP.Char)
        glCommander.AtribuirDataOperador(RstAtualiza)

        Service.ExecuteService("UPDATE Comanda " & RstAtualiza.Update(False) & " WHERE Comanda = " & byComanda, "GERAL", Guid.NewGuid, False, True)
    End Sub

    ''' <summary>
    ''' Refuses the website order byComanda (StatusPedido 10): its items are closed as cancelled
    ''' (Status 200), so that neither the kitchen nor the automatic acceptance takes them.
    ''' </summary>
    Public Sub RecusarPedido(byComanda As Double)
        Dim RstAtualiza As New CentralCompumate.Net.Recordset
        Dim lsComanda As String = ValorSQL(byComanda, CentralCompumate.Net.Recordset.TP.Numerico)

        RstAtualiza.Add("StatusPedido", Enums.StatusPedido.Recusado, CentralCompumate.Net.Recordset.TP.Integer)
        glCommander.AtribuirDataOperador(RstAtualiza)
        Service.ExecuteService("UPDATE ComandaTeleEntrega " & RstAtualiza.Update(False) & " WHERE ComandaTeleEntrega = " & lsComanda, "GERAL", Guid.NewGuid, False, True)

        RstAtualiza.Clear()
        RstAtualiza.Add("Encerrada", 1, CentralCompumate.Net.Recordset.TP.Integer)
        RstAtualiza.Add("Status", Enums.StatusComanda.Cancelado, CentralCompumate.Net.Recordset.TP.Integer)
        glCommander.AtribuirDataOperador(RstAtualiza)
        Service.ExecuteService("UPDATE Comanda " & RstAtualiza.Update(False) & " WHERE Comanda = " & lsComanda, "GERAL", Guid.NewGuid, False, True)
    End Sub

    Private Sub IniciaSomBackGroundPedidoSite()
        TimerRefreshTimeSomSite.Interval = New TimeSpan(0, 0, 6)
        TimerRefreshTimeSomSite.Start()
    End Sub

    Public Sub TimerRefreshTimeSOMTick(sender As Object, e As EventArgs) Handles TimerRefreshTimeSomSite.Tick
        TimerRefreshTimeSomSite.Stop()
        StopBackGroundSoundFile()
    End Sub
End Module
