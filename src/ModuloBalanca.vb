Imports System.IO.Ports

''' <summary>
''' The checkout scale on the serial port glPortaSerialBalanca. Asked with ENQ, it answers STX, the
''' weight in grams in five digits, ETX; while the weight is settling the digits are "IIIII", under
''' zero "NNNNN" and over its limit "SSSSS".
''' </summary>
Module ModuloBalanca

    Private Const ENQ As Byte = 5
    Private Const STX As Integer = 2
    Private Const ETX As Integer = 3

    Private fBalanca As SerialPort

    ''' <summary>
    ''' Sets up the port of the scale: 9600 baud, 8 data bits, no parity, 1 stop bit. An answer is
    ''' awaited glTimeOut milliseconds, 500 when it is not set.
    ''' </summary>
    Public Sub BuscaModeloBalanca()
        fBalanca = New SerialPort(glPortaSerialBalanca, 9600, Parity.None, 8, StopBits.One)
        fBalanca.ReadTimeout = If(glTimeOut > 0, glTimeOut, 500)
        fBalanca.WriteTimeout = fBalanca.ReadTimeout
    End Sub

    ''' <summary>Opens the port and starts byTimer, whose ticks read the scale for byTela.</summary>
    Public Sub IniciaBalanca(byTimer As Timer, byTela As Object)
        fBalanca.Open()
        byTimer.Start()
    End Sub

    ''' <summary>
    ''' Asks the scale for its weight. A stable reading goes to glPesoBalanca (kg);
    ''' glBalancaEstavelComPesoPositivo is True only for a stable weight above zero. byStatus shows
    ''' what the scale answered.
    ''' </summary>
    Public Sub BuscaDadosBalanca(byStatus As Object)
        Dim lResposta As String = ""
        Dim lCaractere As Integer

        glBalancaEstavelComPesoPositivo = False
        Try
            fBalanca.DiscardInBuffer()
            fBalanca.Write({ENQ}, 0, 1)
            Do
                lCaractere = fBalanca.ReadByte()
                If lCaractere = STX Then
                    lResposta = ""
                ElseIf lCaractere <> ETX Then
                    lResposta &= ChrW(lCaractere)
                End If
            Loop Until lCaractere = ETX Or lCaractere < 0
        Catch ex As Exception
            byStatus.Text = "Sem resposta"
            Exit Sub
        End Try

        Select Case lResposta
            Case "IIIII"
                byStatus.Text = "Instável"
            Case "NNNNN"
                byStatus.Text = "Negativo"
            Case "SSSSS"
                byStatus.Text = "Sobrecarga"
            Case Else
                If lResposta.Length = 5 AndAlso IsNumeric(lResposta) Then
                    glPesoBalanca = CDec(lResposta) / 1000
                    glBalancaEstavelComPesoPositivo = glPesoBalanca > 0
                    byStatus.Text = "Estável"
                Else
                    byStatus.Text = "Resposta inválida"
                End If
        End Select
    End Sub

    ''' <summary>Stops byTimer and closes the port of the scale.</summary>
    Public Sub FinalizaBalanca(byTimer As Timer, byTela As Object)
        byTimer.Stop()
        If fBalanca IsNot Nothing AndAlso fBalanca.IsOpen Then fBalanca.Close()
    End Sub

End Module
