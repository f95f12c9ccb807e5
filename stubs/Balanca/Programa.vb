' Stand-in for the checkout scale on the serial port (no scale is attached here).

''' <summary>
''' mono Balanca.exe: prints the device to set as the terminal's scale port, then takes a weight in
''' kg per line ("0.350"), or "I" for a weight that is not stable, until the input ends.
''' </summary>
Public Class Programa
    Public Shared Sub Main()
        Using lBalanca As New BalancaSimulada()
            Console.WriteLine(lBalanca.Porta)
            Dim lLinha As String = Console.ReadLine()
            While lLinha IsNot Nothing
                lLinha = lLinha.Trim()
                lBalanca.Instavel = lLinha.ToUpperInvariant() = "I"
                If Not lBalanca.Instavel AndAlso lLinha <> "" Then
                    lBalanca.Peso = Decimal.Parse(lLinha.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                End If
                lLinha = Console.ReadLine()
            End While
        End Using
    End Sub
End Class
