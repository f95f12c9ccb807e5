''' <summary>
''' Records one extra attached to an order item, with its quantity, text, price and an isSabor flag.
''' The properties pass values straight through, and any total is left to the caller.
''' </summary>
Public Class ComandaItemAdicional
    Private quantidade As Double
    Private adicional As String
    ''' <summary>
    ''' Price is kept as Decimal while quantidade is Double. In VB, multiplying the two yields a
    ''' Double, which loses Decimal exactness unless quantidade is converted to Decimal first.
    ''' </summary>
    Private valor As Decimal
    Private isSabor As Boolean

    Property GetSetQuantidade() As Double
        Get
            Return quantidade
        End Get
        Set(ByVal Value As Double)
            quantidade = Value
        End Set
    End Property

    Property GetSetAdicional() As String
        Get
            Return adicional
        End Get
        Set(ByVal Value As String)
            adicional = Value
        End Set
    End Property

    Property GetSetValor() As Decimal
        Get
            Return valor
        End Get
        Set(ByVal Value As Decimal)
            valor = Value
        End Set
    End Property

    Property GetSetIsSabor() As Boolean
        Get
            Return isSabor
        End Get
        Set(ByVal Value As Boolean)
            isSabor = Value
        End Set
    End Property
End Class
