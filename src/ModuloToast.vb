' Shows a toast control with a message and hides it two to four seconds later with a single shared
' DispatcherTimer. MSGToast uses a toast already on a screen, while MSGToastJanela first adds the
' toast to a given grid, from which the tick handler removes it again. Both store the toast in
' fToast, so a call made before the tick replaces the toast that the tick will hide.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

''' <summary>
''' The toast notices of the WPF screens. They live apart from Module3 so that Module3 loads where
''' WPF is not there (Mono).
''' </summary>
Module ModuloToast

#Region "WPF"

    Private fGrid As System.Windows.Controls.Grid
    Private fToast As New Toast.Toast

    Public Sub MSGToast(byToast As Toast.Toast, byMSG As String, byDuration As Toast.Toast.ToastDuration, byFontSize As Integer, byWidth As Integer, byMargin As Thickness, Optional byHeight As Integer = 0)
        fToast = byToast
        fToast.Visibility = Visibility.Visible

        ' Failures while setting the toast's properties are skipped, so the toast is still shown.
        On Error Resume Next
        fToast.Content = vbCrLf & byMSG & vbCrLf
        fToast.DurationToast = byDuration
        fToast.FontSize = byFontSize
        fToast.MinWidth = byWidth
        If byHeight > 0 Then
            fToast.MinHeight = byHeight
        End If
        fToast.Margin = byMargin
        fToast.Show()

        ' DurationShort gives 3 seconds, DurationLong gives 4, and any other value gives 2.
        Dim intDuration As Byte
        On Error GoTo Trata_Erro
        If byDuration = Toast.Toast.ToastDuration.DurationShort Then
            intDuration = 3
        ElseIf byDuration = Toast.Toast.ToastDuration.DurationLong Then
            intDuration = 4
        Else
            intDuration = 2
        End If

        ' The TimeSpan of (0, 0, n) is n whole seconds, so with DurationLong the toast stays up
        ' for 4 seconds.
        TimerRefreshTime.Interval = New TimeSpan(0, 0, intDuration)
        TimerRefreshTime.Start()

        Exit Sub
Trata_Erro:
        MsgBox("Função MSGToast" & vbCrLf &
               "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
        Exit Sub
    End Sub

    Private WithEvents TimerRefreshTime As New DispatcherTimer

    ''' <summary>
    ''' Hides whichever toast fToast holds now and stops the timer, so each call hides the toast
    ''' only once.
    ''' </summary>
    Private Sub TimerRefreshTimeTick(sender As Object, e As EventArgs) Handles TimerRefreshTime.Tick
        On Error Resume Next
        fToast.Visibility = Visibility.Hidden
        ' fGrid is set only by MSGToastJanela; after a plain MSGToast it is either still Nothing
        ' or still the grid from an earlier call.
        If Not fGrid Is Nothing Then
            fGrid.Children.Remove(fToast)
        End If

        On Error GoTo Trata_Erro
        TimerRefreshTime.Stop()

        Exit Sub
Trata_Erro:
        MsgBox("Função timerRefreshTimeTick" & vbCrLf &
               "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
        Exit Sub
    End Sub

    Public Sub MSGToastJanela(byGrid As Controls.Grid, byToast As Toast.Toast, byMSG As String, byDuration As Toast.Toast.ToastDuration, byFontSize As Integer, byWidth As Integer, byHeight As Integer, byMargin As Thickness)
        fToast = byToast
        fGrid = byGrid
        On Error Resume Next
        ' With Resume Next in force, the toast is still shown even if adding it to the grid fails.
        fGrid.Children.Add(fToast)
        fGrid.DataContext = fToast

        fToast.Content = vbCrLf & byMSG & vbCrLf
        fToast.DurationToast = byDuration
        fToast.FontSize = byFontSize
        fToast.MinWidth = byWidth
        ' Unlike MSGToast, the height is always applied here, including a value of 0.
        fToast.MinHeight = byHeight
        fToast.VerticalAlignment = VerticalAlignment.Bottom
        fToast.VerticalContentAlignment = VerticalAlignment.Bottom
        fToast.HorizontalAlignment = HorizontalAlignment.Center
        fToast.HorizontalContentAlignment = HorizontalAlignment.Center
        fToast.Margin = byMargin
        fToast.Show()

        Dim intDuration As Byte
        On Error GoTo Trata_Erro

        If byDuration = Toast.Toast.ToastDuration.DurationShort Then
            intDuration = 3
        ElseIf byDuration = Toast.Toast.ToastDuration.DurationLong Then
            intDuration = 4
        Else
            intDuration = 2
        End If

        TimerRefreshTime.Interval = New TimeSpan(0, 0, intDuration)
        TimerRefreshTime.Start()

        Exit Sub
Trata_Erro:
        MsgBox("Função MSGToastJanela" & vbCrLf &
               "Erro: " & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")
        Exit Sub
    End Sub

#End Region

End Module
