''' <summary>Ticket texts (ESC/POS) printed on the terminal's own USB printer, glImpressora_Local_USB.</summary>
Module Impressao_Comprovante_Touch

    ''' <summary>
    ''' Prints byTexto on glImpressora_Local_USB as raw bytes, in IBM860 followed by the paper cut,
    ''' as Imprimir_TCPIP sends a ticket; with byVisualizar the ticket is only shown on screen
    ''' (Imprimir_Debugger).
    ''' </summary>
    Public Sub ImprimirTextoBinario(byTexto As String, byVisualizar As Boolean)
        If byVisualizar Then
            Imprimir_Debugger(byTexto)
        Else
            RawPrinterHelper.SendBytesToPrinter_2(glImpressora_Local_USB, Text.Encoding.GetEncoding("IBM860").GetBytes(byTexto & CortaPapel()))
        End If
    End Sub

End Module
