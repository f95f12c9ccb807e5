' Stand-in for Namtuk.MyCommandButtonNET, a third-party Windows Forms command button that
' cannot be had here. It is a plain System.Windows.Forms.Button with the appearance properties
' the program's Designer files set. The state colours and images are real: BackColorOver,
' ForeColorOver and ImageOver while the mouse is over the button, the *Down ones while it is
' pressed, the *Focus ones while it has the focus and the *Disabled ones while it is disabled.
' The other appearance properties (depth, gradient, effects, offsets, drop-down) are kept and
' not drawn.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Namtuk

    Public Class MyCommandButtonNET
        Inherits Button

        Public Enum ecAppearance
            XP
        End Enum

        Public Enum ecAppearanceMode
            Office2007
        End Enum

        ''' <summary>When the depth is drawn. Move and ecMouseMove are two spellings of one value.</summary>
        Public Enum ecEvents
            ecAlways = 0
            ecMouseMove = 1
            Move = 1
            ecOnMouseOut = 2
            OnMousePress = 3
        End Enum

        Public Enum ecGradientType
            Linear
        End Enum

        ''' <summary>The "no effect" names are spellings of one value, 0 (a Designer file assigns CType(0, Short)).</summary>
        Public Enum ecImageEffect
            ecNoEffect = 0
            ecNoImageEffect = 0
            None = 0
            ecFocus = 1
        End Enum

        ''' <summary>Every name used means "no effect".</summary>
        Public Enum ecTextEffect
            ecNoEffect = 0
            ecEffectNone = 0
            ecNone = 0
            None = 0
        End Enum

        Private fMouseOver As Boolean
        Private fPressionado As Boolean

        Private fImagemNormal As Image
        Private fImagemAplicada As Image
        Private fImageOver As Image
        Private fImageDown As Image
        Private fImageFocus As Image
        Private fImageDisabled As Image

        Private fBackColorDisabled As Color = Color.Empty
        Private fBackColorDown As Color = Color.Empty
        Private fBackColorFocus As Color = Color.Empty
        Private fBackColorOver As Color = Color.Empty
        Private fForeColorDisabled As Color = Color.Empty
        Private fForeColorDown As Color = Color.Empty
        Private fForeColorFocus As Color = Color.Empty
        Private fForeColorOver As Color = Color.Empty
        Private fShowFocus As Boolean = True

#Region "State colours and images"

        ''' <summary>The colour shown for the button's current state; the normal one is what was set.</summary>
        Public Overrides Property BackColor As Color
            Get
                Dim lCor As Color = CorDoEstado(fBackColorDisabled, fBackColorDown, fBackColorOver, fBackColorFocus)
                Return If(lCor.IsEmpty, MyBase.BackColor, lCor)
            End Get
            Set(value As Color)
                MyBase.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Dim lCor As Color = CorDoEstado(fForeColorDisabled, fForeColorDown, fForeColorOver, fForeColorFocus)
                Return If(lCor.IsEmpty, MyBase.ForeColor, lCor)
            End Get
            Set(value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>The normal image; the one drawn follows the state (ImageOver, ImageDown, ...).</summary>
        Public Shadows Property Image As Image
            Get
                SincronizaImagemNormal()
                Return fImagemNormal
            End Get
            Set(value As Image)
                fImagemNormal = value
                AplicaEstado()
            End Set
        End Property

        Public Property BackColorDisabled As Color
            Get
                Return fBackColorDisabled
            End Get
            Set(value As Color)
                fBackColorDisabled = value
                Invalidate()
            End Set
        End Property

        Public Property BackColorDown As Color
            Get
                Return fBackColorDown
            End Get
            Set(value As Color)
                fBackColorDown = value
                Invalidate()
            End Set
        End Property

        Public Property BackColorFocus As Color
            Get
                Return fBackColorFocus
            End Get
            Set(value As Color)
                fBackColorFocus = value
                Invalidate()
            End Set
        End Property

        Public Property BackColorOver As Color
            Get
                Return fBackColorOver
            End Get
            Set(value As Color)
                fBackColorOver = value
                Invalidate()
            End Set
        End Property

        Public Property ForeColorDisabled As Color
            Get
                Return fForeColorDisabled
            End Get
            Set(value As Color)
                fForeColorDisabled = value
                Invalidate()
            End Set
        End Property

        Public Property ForeColorDown As Color
            Get
                Return fForeColorDown
            End Get
            Set(value As Color)
                fForeColorDown = value
                Invalidate()
            End Set
        End Property

        Public Property ForeColorFocus As Color
            Get
                Return fForeColorFocus
            End Get
            Set(value As Color)
                fForeColorFocus = value
                Invalidate()
            End Set
        End Property

        Public Property ForeColorOver As Color
            Get
                Return fForeColorOver
            End Get
            Set(value As Color)
                fForeColorOver = value
                Invalidate()
            End Set
        End Property

        Public Property ImageOver As Image
            Get
                Return fImageOver
            End Get
            Set(value As Image)
                fImageOver = value
                AplicaEstado()
            End Set
        End Property

        Public Property ImageDown As Image
            Get
                Return fImageDown
            End Get
            Set(value As Image)
                fImageDown = value
                AplicaEstado()
            End Set
        End Property

        Public Property ImageFocus As Image
            Get
                Return fImageFocus
            End Get
            Set(value As Image)
                fImageFocus = value
                AplicaEstado()
            End Set
        End Property

        Public Property ImageDisabled As Image
            Get
                Return fImageDisabled
            End Get
            Set(value As Image)
                fImageDisabled = value
                AplicaEstado()
            End Set
        End Property

        ''' <summary>False hides the focus rectangle.</summary>
        Public Property ShowFocus As Boolean
            Get
                Return fShowFocus
            End Get
            Set(value As Boolean)
                fShowFocus = value
                Invalidate()
            End Set
        End Property

        Protected Overrides ReadOnly Property ShowFocusCues As Boolean
            Get
                Return fShowFocus AndAlso MyBase.ShowFocusCues
            End Get
        End Property

        ''' <summary>Picks the value for the state: disabled, then pressed, then mouse over, then focused.</summary>
        Private Function CorDoEstado(byDisabled As Color, byDown As Color, byOver As Color, byFocus As Color) As Color
            If Not Enabled Then Return byDisabled
            If fPressionado AndAlso Not byDown.IsEmpty Then Return byDown
            If fMouseOver AndAlso Not byOver.IsEmpty Then Return byOver
            If Focused AndAlso Not byFocus.IsEmpty Then Return byFocus
            Return Color.Empty
        End Function

        Private Function ImagemDoEstado() As Image
            If Not Enabled Then Return If(fImageDisabled, fImagemNormal)
            If fPressionado AndAlso fImageDown IsNot Nothing Then Return fImageDown
            If fMouseOver AndAlso fImageOver IsNot Nothing Then Return fImageOver
            If Focused AndAlso fImageFocus IsNot Nothing Then Return fImageFocus
            Return fImagemNormal
        End Function

        ''' <summary>An image set through the base Button (not through this class) becomes the normal one.</summary>
        Private Sub SincronizaImagemNormal()
            If Not Object.ReferenceEquals(MyBase.Image, fImagemAplicada) Then
                fImagemNormal = MyBase.Image
                fImagemAplicada = MyBase.Image
            End If
        End Sub

        Private Sub AplicaEstado()
            SincronizaImagemNormal()
            Dim lImagem As Image = ImagemDoEstado()
            If Not Object.ReferenceEquals(MyBase.Image, lImagem) Then
                fImagemAplicada = lImagem
                MyBase.Image = lImagem
            End If
            Invalidate()
        End Sub

#End Region

#Region "Appearance properties kept as they are set"

        Public Property Appearance As ecAppearance
        Public Property AppearanceMode As ecAppearanceMode
        Public Property BorderColor As Color = Color.Empty
        Public Property Depth As Short
        Public Property DepthEvent As ecEvents
        Public Property DropDownPicture As Image
        Public Property DropDownWidth As Short
        Public Property GradientMode As LinearGradientMode
        Public Property GradientType As ecGradientType
        Public Property ImageEffect As ecImageEffect
        Public Property ImageOffset As Point
        Public Property TextEffect As ecTextEffect
        Public Property TextEffectSize As Single
        Public Property TextFadeCycle As Short
        Public Property TextFadeSpeed As Short
        Public Property TextOffset As Point

#End Region

#Region "State tracking"

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            fMouseOver = True
            AplicaEstado()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            fMouseOver = False
            fPressionado = False
            AplicaEstado()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseDown(mevent As MouseEventArgs)
            If mevent.Button = MouseButtons.Left Then
                fPressionado = True
                AplicaEstado()
            End If
            MyBase.OnMouseDown(mevent)
        End Sub

        Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
            If fPressionado Then
                fPressionado = False
                AplicaEstado()
            End If
            MyBase.OnMouseUp(mevent)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            AplicaEstado()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            AplicaEstado()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            If Not Enabled Then
                fMouseOver = False
                fPressionado = False
            End If
            AplicaEstado()
            MyBase.OnEnabledChanged(e)
        End Sub

#End Region

    End Class

End Namespace
