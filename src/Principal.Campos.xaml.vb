Imports System.Windows.Controls

Partial Public Class PrincipalWindow
    Inherits System.Windows.Window

    Private _selectedListBoxItem As ListBoxItem
    Private fCategoria As Double

#Region "TRATAMENTO EVENTO TOGGLE BUTTON"
    ''' <summary>
    ''' Border of the highlighted category, turned white again when the timers stop or the tables
    ''' load.
    ''' </summary>
    Private fToggleButton As Border
    Private fTxtCategoria As TextBlock

    Private fToggleButtonItemComanda As Border
    Private fTxtItemComanda As String

    Private fToggleButtonMesas As Border
    Private fTxtMesas As String
#End Region

#Region "ABRIR TELAS ADICIONAIS"
    Private fTelaAdicionaisAberta As Boolean
#End Region

#Region "TIMER7"
    ''' <summary>
    ''' Seconds between table-list reloads, copied from glTempoTimerComandas only in CmdMesas_Click;
    ''' the countdown also restarts from it.
    ''' </summary>
    Private fTempoTimerComandas As Integer
    ''' <summary>
    ''' Countdown shown in lblTimer, lowered each second and reset to fTempoTimerComandas on
    ''' reaching 0.
    ''' </summary>
    Private fTempoTimerAtual As Integer
#End Region


#Region "PÁGINAS"
#End Region

End Class
