''' <summary>
''' Groups nested enumerations for order types, delivery options, statuses and origins, each value
''' assigned an explicit integer; the class has no other members, so each enum is referenced as
''' Enums.Name.
''' </summary>
Public Class Enums

    Public Enum TipoComanda
        VemBuscar = 0
        TeleEntrega = 1
    End Enum

    Public Enum TipoEntrega
        Entrega = 0
        Retirada = 1
    End Enum

    Public Enum TipoEntregaRetiradaDelivery
        DataHoraPedido = 0
        SelecionarDataHora = 1
        SelecionarOpcaoDisponivelInformarHora = 2
        SelecionarOpcaoDisponivel = 3
    End Enum

    Public Enum StatusComanda
        ''' <summary>
        ''' Values jump in steps of ten, with EtiquetaImpressa at 21 and Cancelado at 200, so the
        ''' numbers are not contiguous indexes.
        ''' </summary>
        Novo = 0
        Producao = 10
        Impresso_Producao = 20
        EtiquetaImpressa = 21
        AguardandoEntrega = 30
        Entregue = 40
        Cancelado = 200
    End Enum

    Public Enum StatusPedido
        AguardandoLiberacao = 0
        Recusado = 10
        Confirmado = 20
        EmProducao = 30
        AguardandoRetirada = 40
        SaiuEntrega = 50
        Entregue = 60
        Cancelado = 200

        ''' <summary>
        ''' ERRO_INTERNO lies far outside the 0 to 200 range used by the other members.
        ''' </summary>
        ERRO_INTERNO = 99999
    End Enum

    Public Enum TipoComandaTeleEntregaDescontoAcrescimo
        Frete = 0
        CondPgto = 1
        ValeCredito = 2
    End Enum

    Public Enum OrigemPedido
        ComandaTouch = 0
        Delivery = 1
        ComandaDelivery = 2
    End Enum

    Public Enum TipoMesa
        ''' <summary>
        ''' This is the only enum with negative values, which sit below SemMesa = 0 and Mesa = 1.
        ''' </summary>
        Site = -3
        VemBuscar = -2
        TeleEntrega = -1
        SemMesa = 0
        Mesa = 1
    End Enum

End Class
