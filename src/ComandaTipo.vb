''' <summary>The order a conference is printed for: its delivery number, or its pickup number.</summary>
Public Class ComandaTipo
    Public TeleEntrega As Double
    Public VemBuscar As Double
End Class
