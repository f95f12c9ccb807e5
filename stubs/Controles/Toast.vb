' Stand-in for Toast.Toast, a third-party WPF notice control that cannot be had here. A plain
' ContentControl drawn as a rounded dark box with light text; Show() makes it visible with a short
' fade and hides it again when its DurationToast has passed. Hidden until shown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Namespace Toast

    Public Class Toast
        Inherits ContentControl

        ''' <summary>How long a notice stays: DurationShort 3 s, DurationLong 4 s, the others 2 s.</summary>
        Public Enum ToastDuration
            Normal = 0
            [Short] = 1
            DurationShort = 2
            DurationLong = 3
            DIALOGO = 4
        End Enum

        Public Enum AnimationStyle
            Top = 0
        End Enum

        Private Shared ReadOnly sEntrada As TimeSpan = TimeSpan.FromMilliseconds(150)
        Private Shared ReadOnly sSaida As TimeSpan = TimeSpan.FromMilliseconds(300)

        Private ReadOnly fTimer As New DispatcherTimer()
        Private fGeracao As Integer

        Public Property DurationToast As ToastDuration = ToastDuration.Normal

        Private Shared ReadOnly sModelo As ControlTemplate = CriaModelo()

        ''' <summary>A rounded box (Background, Padding) around the content, placed by the content alignments.</summary>
        Private Shared Function CriaModelo() As ControlTemplate
            Dim lBorda As New FrameworkElementFactory(GetType(Border))
            lBorda.SetValue(Border.CornerRadiusProperty, New CornerRadius(8))
            lBorda.SetValue(Border.BackgroundProperty, New TemplateBindingExtension(BackgroundProperty))
            lBorda.SetValue(Border.PaddingProperty, New TemplateBindingExtension(PaddingProperty))
            Dim lConteudo As New FrameworkElementFactory(GetType(ContentPresenter))
            lConteudo.SetValue(HorizontalAlignmentProperty, New TemplateBindingExtension(HorizontalContentAlignmentProperty))
            lConteudo.SetValue(VerticalAlignmentProperty, New TemplateBindingExtension(VerticalContentAlignmentProperty))
            lBorda.AppendChild(lConteudo)

            Dim lModelo As New ControlTemplate(GetType(Toast)) With {.VisualTree = lBorda}
            lModelo.Seal()
            Return lModelo
        End Function

        Public Sub New()
            ' A local value, so that the theme's ContentControl style does not replace it.
            Template = sModelo
            Background = New SolidColorBrush(Color.FromArgb(&HDD, &H20, &H20, &H20))
            Foreground = Brushes.White
            Padding = New Thickness(16, 4, 16, 4)
            HorizontalContentAlignment = HorizontalAlignment.Center
            VerticalContentAlignment = VerticalAlignment.Center
            IsHitTestVisible = False
            Visibility = Visibility.Collapsed
            AddHandler fTimer.Tick, AddressOf TempoEsgotado
        End Sub

        Private Shared Function Duracao(byDuracao As ToastDuration) As TimeSpan
            Select Case byDuracao
                Case ToastDuration.DurationShort
                    Return TimeSpan.FromSeconds(3)
                Case ToastDuration.DurationLong
                    Return TimeSpan.FromSeconds(4)
                Case Else
                    Return TimeSpan.FromSeconds(2)
            End Select
        End Function

        ''' <summary>Shows the notice and hides it again after DurationToast.</summary>
        Public Sub Show()
            fGeracao += 1
            fTimer.Stop()
            Visibility = Visibility.Visible
            BeginAnimation(OpacityProperty, New DoubleAnimation(0.0, 1.0, New Duration(sEntrada)))
            Dim lVisivel As TimeSpan = Duracao(DurationToast) - sSaida
            fTimer.Interval = If(lVisivel > TimeSpan.Zero, lVisivel, TimeSpan.Zero)
            fTimer.Start()
        End Sub

        Private Sub TempoEsgotado(sender As Object, e As EventArgs)
            fTimer.Stop()
            Dim lGeracao As Integer = fGeracao
            Dim lSaida As New DoubleAnimation(0.0, New Duration(sSaida))
            AddHandler lSaida.Completed,
                Sub()
                    ' A Show() during the fade starts a new notice, which this fade must not hide.
                    If lGeracao <> fGeracao Then Return
                    Visibility = Visibility.Collapsed
                    BeginAnimation(OpacityProperty, Nothing)
                End Sub
            BeginAnimation(OpacityProperty, lSaida)
        End Sub

    End Class

End Namespace
