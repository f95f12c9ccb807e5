Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Data

Namespace CustomXaml

    ''' <summary>
    ''' Turns a true/false (or 1/0) value into TrueBrush or FalseBrush. These hold whatever the view
    ''' sets, a colour or a number given as text, and come back as the bound property's type.
    ''' </summary>
    Public Class BooleanConverter
        Implements IValueConverter

        Public Property TrueBrush As Object
        Public Property FalseBrush As Object

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim lValor As Object = If(CBool(value), TrueBrush, FalseBrush)
            If TypeOf lValor Is String AndAlso targetType IsNot GetType(String) AndAlso targetType IsNot GetType(Object) Then
                Return TypeDescriptor.GetConverter(targetType).ConvertFromInvariantString(CStr(lValor))
            End If
            Return lValor
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class

End Namespace
