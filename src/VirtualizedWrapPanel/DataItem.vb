' Pairs an Integer code with a name for a list item, exposed as read-write properties.
Namespace VirtualizedWrapPanel
Public Class DataItem
    Private _mCodigo As Integer
    Private _mNome As String

    Public Sub New(ByVal codigo As Double, ByVal nome As String)
        ' CInt rounds to the nearest even value: 2.5 gives 2 and 3.7 gives 4.
        _mCodigo = CInt(codigo)
        _mNome = nome
    End Sub

    Public Property Codigo() As Integer
        Get
            Return _mCodigo
        End Get
        Set(value As Integer)
            _mCodigo = value
        End Set
    End Property

    Public Property Nome() As String
        Get
            Return _mNome
        End Get
        Set(value As String)
            _mNome = value
        End Set
    End Property
End Class
End Namespace
