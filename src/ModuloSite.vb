Module ModuloSite
    Private WithEvents TimerRefreshTimeSomSite As New System.Windows.Threading.DispatcherTimer

    Public Sub AceitarPedidoAutomatico()
        Dim Rst As New CentralCompumate.Net.Recordset
        Dim Sql As String

        Sql = "SELECT DISTINCT Tele.ComandaTeleEntrega AS Comanda FROM ComandaTeleEntrega AS Tele
                      INNER JOIN Comanda ON Comanda.Comanda = Tele.ComandaTeleEntrega
                      WHERE Status = 0 AND Origem = 1 AND Encerrada = 0"

        OpenService(Rst, Sql, "ComandaTeleEntrega", "GERAL", False, True, 0)

        Dim RstAtualiza As New CentralCompumate.Net.Recordset

        If Not Rst.EOF Then
            IniciaSomBackGroundPedidoSite()
            PlayBackgroundSoundFile("toque.wav", AudioPlayMode.BackgroundLoop, 3)
        End If

        While Not Rst.EOF
            If Rst("Comanda") > 0 Then
                'Se não sair a porcaria do pedido muda pra não dar erro no visual cliente
                RstAtualiza.Clear()
                RstAtualiza.Add("StatusPedido", 20, CentralCompumate.Net.Recordset.TP.Integer)
                RstAtualiza.Add("TempoPedido", glTempoMedioProducao, CentralCompumate.Net.Recordset.TP.Integer)
                RstAtualiza.Add("QtdeTeleEntrega", 1, CentralCompumate.Net.Recordset.TP.Integer)
                glCommander.AtribuirDataOperador(RstAtualiza)

                Service.ExecuteService("UPDATE ComandaTeleEntrega " & RstAtualiza.Update(False) & " WHERE ComandateleEntrega = " & Rst("Comanda"), "GERAL", Guid.NewGuid, False, True)

                Dim tipoComanda As New ComandaTipo
                tipoComanda.TeleEntrega = Rst("Comanda")
                tipoComanda.VemBuscar = 0

                If glImprimirComandaTCPIP Then
                    Module2.ImprimirProducao_ImpressoraIP(Rst("Comanda"), Rst("Comanda"), 0, False, 0)
                End If

                RstAtualiza.Clear()
                RstAtualiza.Add("Encerrada", 1, CentralCompumate.Net.Recordset.TP.Char)
                RstAtualiza.Add("Enviado", 1, CentralCompumate.Net.Recordset.TP.Char)
                RstAtualiza.Add("Status", 20, CentralCompumate.Net.Recordset.TP.Char)
                glCommander.AtribuirDataOperador(RstAtualiza)

                Service.ExecuteService("UPDATE Comanda " & RstAtualiza.Update(False) & " WHERE Comanda = " & Rst("Comanda"), "GERAL", Guid.NewGuid, False, True)

                Threading.Thread.Sleep(1000)
            End If
            Rst.MoveNext()
        End While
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
