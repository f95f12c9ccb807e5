''' <summary>
''' Holds one order as a mutable record. Each private field is read and written only through its
''' matching GetSet property, with no validation or derived values, so whatever a caller stores is
''' returned unchanged. Line items hang off the order as a list of ComandaItem, and each item
''' carries its own list of ComandaItemAdicional.
''' </summary>
Public Class Comanda
    ''' <summary>
    ''' Numeric identifiers are stored as Double, which represents whole numbers exactly only up to
    ''' 2^53, so larger values would round.
    ''' </summary>
    Private numComanda As Double
    Private controle As Double
    Private tipoEntrega As TipoEntrega
    Private origemComanda As OrigemComanda
    Private status As Status
    Private telefone As String
    Private nome As String
    ''' <summary>
    ''' Money is kept as Decimal so amounts like 0.10 + 0.20 add to exactly 0.30, which Double would
    ''' not guarantee. Nothing here ties valor to the sum of the items or to valorTeleEntrega.
    ''' </summary>
    Private valor As Decimal
    Private valorTeleEntrega As Decimal
    Private endereco As String
    ''' <summary>
    ''' This field starts as Nothing because the class has no constructor or initializer, so callers
    ''' must assign a list before iterating or adding to it.
    ''' </summary>
    Private itensComanda As List(Of ComandaItem)
    Private freteGratis As Boolean
    Private formaPgto As String
    Private enviarLinkPix As Boolean

    Property GetSetNumComanda() As Double
        Get
            Return numComanda
        End Get
        Set(ByVal Value As Double)
            numComanda = Value
        End Set
    End Property

    Property GetSetControle() As Double
        Get
            Return controle
        End Get
        Set(ByVal Value As Double)
            controle = Value
        End Set
    End Property

    Property GetSetTipoEntrega() As TipoEntrega
        Get
            Return tipoEntrega
        End Get
        Set(ByVal Value As TipoEntrega)
            tipoEntrega = Value
        End Set
    End Property

    Property GetSetOrigemComanda() As OrigemComanda
        Get
            Return origemComanda
        End Get
        Set(ByVal Value As OrigemComanda)
            origemComanda = Value
        End Set
    End Property

    Property GetSetStatus() As Status
        Get
            Return status
        End Get
        Set(ByVal Value As Status)
            status = Value
        End Set
    End Property

    Property GetSetTelefone() As String
        Get
            Return telefone
        End Get
        Set(ByVal Value As String)
            telefone = Value
        End Set
    End Property

    Property GetSetNome() As String
        Get
            Return nome
        End Get
        Set(ByVal Value As String)
            nome = Value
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

    Property GetSetValorTeleEntrega() As Decimal
        Get
            Return valorTeleEntrega
        End Get
        Set(ByVal Value As Decimal)
            valorTeleEntrega = Value
        End Set
    End Property

    Property GetSetEndereco() As String
        Get
            Return endereco
        End Get
        Set(ByVal Value As String)
            endereco = Value
        End Set
    End Property

    ''' <summary>
    ''' Get returns the stored list itself rather than a copy, so adding or removing items through
    ''' the returned reference changes this order directly.
    ''' </summary>
    Property GetSetItensComanda() As List(Of ComandaItem)
        Get
            Return itensComanda
        End Get
        Set(ByVal Value As List(Of ComandaItem))
            itensComanda = Value
        End Set
    End Property

    ''' <summary>
    ''' The flag is stored independently of valorTeleEntrega, and setting it does not change that
    ''' amount.
    ''' </summary>
    Property GetSetFreteGratis() As Boolean
        Get
            Return freteGratis
        End Get
        Set(ByVal Value As Boolean)
            freteGratis = Value
        End Set
    End Property

    Property GetSetFormaPgto() As String
        Get
            Return formaPgto
        End Get
        Set(ByVal Value As String)
            formaPgto = Value
        End Set
    End Property

    Property GetSetEnviarLinkPix() As Boolean
        Get
            Return enviarLinkPix
        End Get
        Set(ByVal Value As Boolean)
            enviarLinkPix = Value
        End Set
    End Property
End Class
