''' <summary>The simplified pickup order: TeleEntrega's window, for a pickup comanda.</summary>
Public Class VemBuscar
    Inherits TeleEntrega

    Public Sub New()
        fVemBuscar = True
    End Sub
End Class
