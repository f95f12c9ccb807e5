' Stand-in for ZBobb.AlphaBlendTextBox, a third-party Windows Forms text box with a see-through
' background that cannot be had here. A System.Windows.Forms.TextBox whose BackAlpha (0..255) is
' applied as the alpha of its BackColor; how much of it shows depends on how the platform draws
' a text box (the Windows edit control paints the colour opaque).
Imports System.Drawing
Imports System.Windows.Forms

Namespace ZBobb

    Public Class AlphaBlendTextBox
        Inherits TextBox

        Private fBackAlpha As Integer = 255
        Private fIniciado As Boolean

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            fIniciado = True
        End Sub

        ''' <summary>Alpha of the background colour, 0 (clear) to 255 (opaque).</summary>
        Public Property BackAlpha As Integer
            Get
                Return fBackAlpha
            End Get
            Set(value As Integer)
                fBackAlpha = Math.Max(0, Math.Min(255, value))
                BackColor = MyBase.BackColor
            End Set
        End Property

        ''' <summary>The colour set keeps its red, green and blue; its alpha is BackAlpha.</summary>
        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                ' The base constructor sets colours before this class is ready to take an alpha.
                If value.IsEmpty OrElse Not fIniciado Then
                    MyBase.BackColor = value
                Else
                    MyBase.BackColor = Color.FromArgb(fBackAlpha, value.R, value.G, value.B)
                End If
            End Set
        End Property

    End Class

End Namespace
