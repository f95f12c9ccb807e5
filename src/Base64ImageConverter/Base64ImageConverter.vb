' WPF binding converter that turns a Base64 string into a BitmapImage for display. Converting back
' returns the value's text with surrounding whitespace trimmed.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Base64ImageConverter
Public Class Base64ImageConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim base64String = TryCast(value, String)
        ' Any value that is not a String, including Nothing, yields Nothing, so the bound image
        ' stays empty.
        If base64String Is Nothing Then Return Nothing
        Dim imageSource = New BitmapImage
        imageSource.BeginInit()
        ' Convert.FromBase64String throws FormatException on malformed text, and the exception
        ' escapes the converter. The decoded bytes are read through this MemoryStream, which the
        ' image keeps as its StreamSource.
        imageSource.StreamSource = New MemoryStream(System.Convert.FromBase64String(base64String))
        imageSource.EndInit()
        Return imageSource
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value.ToString().Trim()
    End Function
End Class
End Namespace
