Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace CustomXaml

    ''' <summary>
    ''' Text drawn as a shape: the glyphs of Text, in the font properties, filled with Fill and
    ''' outlined with Stroke of StrokeThickness, inside Padding.
    ''' </summary>
    Public Class OutlinedText
        Inherits FrameworkElement

        ''' <summary>
        ''' Changing text, thickness, padding or font changes the element's size, so these
        ''' properties re-run MeasureOverride as well as OnRender. Fill and Stroke only change
        ''' colour, so they use AffectsRender alone.
        ''' </summary>
        Private Const fOpcoes As FrameworkPropertyMetadataOptions = FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender

        ''' <summary>
        ''' Text defaults to the empty string. A Nothing set later is turned back into an empty
        ''' string in CriaTexto.
        ''' </summary>
        Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(OutlinedText), New FrameworkPropertyMetadata("", fOpcoes))
        Public Shared ReadOnly FillProperty As DependencyProperty = DependencyProperty.Register("Fill", GetType(Brush), GetType(OutlinedText), New FrameworkPropertyMetadata(Brushes.Black, FrameworkPropertyMetadataOptions.AffectsRender))
        ''' <summary>
        ''' Stroke defaults to Nothing, which means OnRender draws no outline at all.
        ''' </summary>
        Public Shared ReadOnly StrokeProperty As DependencyProperty = DependencyProperty.Register("Stroke", GetType(Brush), GetType(OutlinedText), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))
        ''' <summary>
        ''' The thickness takes part in measuring because the stroke extends half its width outside
        ''' the glyph edges on every side.
        ''' </summary>
        Public Shared ReadOnly StrokeThicknessProperty As DependencyProperty = DependencyProperty.Register("StrokeThickness", GetType(Double), GetType(OutlinedText), New FrameworkPropertyMetadata(1.0, fOpcoes))
        Public Shared ReadOnly PaddingProperty As DependencyProperty = DependencyProperty.Register("Padding", GetType(Thickness), GetType(OutlinedText), New FrameworkPropertyMetadata(New Thickness(0), fOpcoes))
        ''' <summary>
        ''' The four font properties reuse TextElement's properties with Inherits. A font family,
        ''' size, style or weight set on an ancestor such as the window flows down to this element,
        ''' as it does for ordinary text. Without such a value, the system message font is used.
        ''' </summary>
        Public Shared ReadOnly FontFamilyProperty As DependencyProperty = TextElement.FontFamilyProperty.AddOwner(GetType(OutlinedText), New FrameworkPropertyMetadata(SystemFonts.MessageFontFamily, fOpcoes Or FrameworkPropertyMetadataOptions.Inherits))
        Public Shared ReadOnly FontSizeProperty As DependencyProperty = TextElement.FontSizeProperty.AddOwner(GetType(OutlinedText), New FrameworkPropertyMetadata(SystemFonts.MessageFontSize, fOpcoes Or FrameworkPropertyMetadataOptions.Inherits))
        Public Shared ReadOnly FontStyleProperty As DependencyProperty = TextElement.FontStyleProperty.AddOwner(GetType(OutlinedText), New FrameworkPropertyMetadata(FontStyles.Normal, fOpcoes Or FrameworkPropertyMetadataOptions.Inherits))
        Public Shared ReadOnly FontWeightProperty As DependencyProperty = TextElement.FontWeightProperty.AddOwner(GetType(OutlinedText), New FrameworkPropertyMetadata(FontWeights.Normal, fOpcoes Or FrameworkPropertyMetadataOptions.Inherits))

        ''' <summary>
        ''' The wrapper properties only forward to GetValue and SetValue. XAML and bindings set the
        ''' dependency properties directly, so logic added to these setters would be skipped.
        ''' </summary>
        Public Property Text As String
            Get
                Return CStr(GetValue(TextProperty))
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

        Public Property Fill As Brush
            Get
                Return CType(GetValue(FillProperty), Brush)
            End Get
            Set(value As Brush)
                SetValue(FillProperty, value)
            End Set
        End Property

        Public Property Stroke As Brush
            Get
                Return CType(GetValue(StrokeProperty), Brush)
            End Get
            Set(value As Brush)
                SetValue(StrokeProperty, value)
            End Set
        End Property

        Public Property StrokeThickness As Double
            Get
                Return CDbl(GetValue(StrokeThicknessProperty))
            End Get
            Set(value As Double)
                SetValue(StrokeThicknessProperty, value)
            End Set
        End Property

        Public Property Padding As Thickness
            Get
                Return CType(GetValue(PaddingProperty), Thickness)
            End Get
            Set(value As Thickness)
                SetValue(PaddingProperty, value)
            End Set
        End Property

        Public Property FontFamily As FontFamily
            Get
                Return CType(GetValue(FontFamilyProperty), FontFamily)
            End Get
            Set(value As FontFamily)
                SetValue(FontFamilyProperty, value)
            End Set
        End Property

        Public Property FontSize As Double
            Get
                Return CDbl(GetValue(FontSizeProperty))
            End Get
            Set(value As Double)
                SetValue(FontSizeProperty, value)
            End Set
        End Property

        Public Property FontStyle As FontStyle
            Get
                Return CType(GetValue(FontStyleProperty), FontStyle)
            End Get
            Set(value As FontStyle)
                SetValue(FontStyleProperty, value)
            End Set
        End Property

        Public Property FontWeight As FontWeight
            Get
                Return CType(GetValue(FontWeightProperty), FontWeight)
            End Get
            Set(value As FontWeight)
                SetValue(FontWeightProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Builds a new FormattedText on every call, so measuring and rendering always use the same
        ''' current property values. The black brush has no visible effect, because only the
        ''' geometry of the glyphs is drawn and its colour comes from Fill.
        ''' </summary>
        Private Function CriaTexto() As FormattedText
            Return New FormattedText(If(Text, ""), CultureInfo.CurrentUICulture, FlowDirection,
                                     New Typeface(FontFamily, FontStyle, FontWeight, FontStretches.Normal),
                                     FontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        End Function

        ''' <summary>
        ''' The available size is ignored and the text is not wrapped. Trailing spaces count toward
        ''' the width. For example, text 100 wide and 20 high, with padding 5 on each side and
        ''' stroke 2, gives 100+5+5+2 = 112 by 20+5+5+2 = 32.
        ''' </summary>
        Protected Overrides Function MeasureOverride(availableSize As System.Windows.Size) As System.Windows.Size
            Dim lTexto As FormattedText = CriaTexto()
            Return New System.Windows.Size(lTexto.WidthIncludingTrailingWhitespace + Padding.Left + Padding.Right + StrokeThickness,
                                           lTexto.Height + Padding.Top + Padding.Bottom + StrokeThickness)
        End Function

        Protected Overrides Sub OnRender(drawingContext As DrawingContext)
            ' The origin is moved by half the stroke so the outer half of the outline stays inside
            ' the measured box. With padding 5 and stroke 2, the text starts at (6, 6).
            Dim lInicio As New System.Windows.Point(Padding.Left + StrokeThickness / 2, Padding.Top + StrokeThickness / 2)
            Dim lContorno As Pen = Nothing
            ' A pen is made only for a set Stroke with a positive thickness. A Nothing pen fills
            ' the glyphs without an outline.
            If Stroke IsNot Nothing AndAlso StrokeThickness > 0 Then lContorno = New Pen(Stroke, StrokeThickness)
            ' The glyphs are converted into one geometry placed at lInicio, then filled with Fill
            ' and outlined with the pen.
            drawingContext.DrawGeometry(Fill, lContorno, CriaTexto().BuildGeometry(lInicio))
        End Sub
    End Class

End Namespace
