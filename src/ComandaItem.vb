''' <summary>
''' Describes one line of an order with its quantity, product text and price, plus a list of
''' ComandaItemAdicional extras. Every field goes through a GetSet property that stores and returns
''' values without checks.
''' </summary>
Public Class ComandaItem
    Private controle As Double
    Private quantidade As Double
    Private produto As String
    Private valor As Decimal
    ''' <summary>
    ''' This list is Nothing until assigned, and the getter hands back the same list instance, so
    ''' edits made through it affect this item.
    ''' </summary>
    Private adicionaisItens As List(Of ComandaItemAdicional)

    Property GetSetControle() As Double
        Get
            Return controle
        End Get
        Set(ByVal Value As Double)
            controle = Value
        End Set
    End Property

    Property GetSetQuantidade() As Double
        Get
            Return quantidade
        End Get
        Set(ByVal Value As Double)
            quantidade = Value
        End Set
    End Property

    Property GetSetProduto() As String
        Get
            Return produto
        End Get
        Set(ByVal Value As String)
            produto = Value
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

    Property GetSetAdicionalItem() As List(Of ComandaItemAdicional)
        Get
            Return adicionaisItens
        End Get
        Set(ByVal Value As List(Of ComandaItemAdicional))
            adicionaisItens = Value
        End Set
    End Property

End Class
