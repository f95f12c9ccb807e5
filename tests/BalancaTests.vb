Imports Balanca

''' <summary>
''' The self-service scale: the scale functions reading the stand-in scale (a pseudo-terminal that
''' answers like the scale) through the serial port, the way FrmAutoPeso reads it.
''' </summary>
<TestFixture>
Public Class BalancaTests
    Private fBalanca As BalancaSimulada
    Private fTimer As System.Windows.Forms.Timer

    <SetUp>
    Public Sub Preparar()
        fBalanca = New BalancaSimulada()
        fTimer = New System.Windows.Forms.Timer()
        glPortaSerialBalanca = fBalanca.Porta
        glTimeOut = 0
        glPesoBalanca = 0
        BuscaModeloBalanca()
        IniciaBalanca(fTimer, Nothing)
    End Sub

    <TearDown>
    Public Sub Encerrar()
        FinalizaBalanca(fTimer, Nothing)
        fBalanca.Dispose()
    End Sub

    <Test>
    Public Sub LePesoEstavelInstavelEVazio()
        Dim lStatus As New System.Windows.Forms.Label()

        fBalanca.Peso = 1.234D
        BuscaDadosBalanca(lStatus)
        Assert.That(glPesoBalanca, [Is].EqualTo(1.234D))
        Assert.That(glBalancaEstavelComPesoPositivo, [Is].True)

        ' Settling: the last weight stays, and nothing is taken as stable.
        fBalanca.Instavel = True
        BuscaDadosBalanca(lStatus)
        Assert.That(glBalancaEstavelComPesoPositivo, [Is].False)
        Assert.That(lStatus.Text, [Is].EqualTo("Instável"))

        ' Empty scale: a stable zero is no weight to record.
        fBalanca.Instavel = False
        fBalanca.Peso = 0
        BuscaDadosBalanca(lStatus)
        Assert.That(glPesoBalanca, [Is].EqualTo(0))
        Assert.That(glBalancaEstavelComPesoPositivo, [Is].False)
    End Sub

    <Test>
    Public Sub BalancaQueNaoRespondeNaoDaPeso()
        Dim lStatus As New System.Windows.Forms.Label()
        fBalanca.Peso = 0.5D
        BuscaDadosBalanca(lStatus)
        Assert.That(glBalancaEstavelComPesoPositivo, [Is].True)

        fBalanca.Dispose()
        BuscaDadosBalanca(lStatus)
        Assert.That(glBalancaEstavelComPesoPositivo, [Is].False)
    End Sub
End Class
