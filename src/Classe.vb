' Declares enumerations for order origin, order type, delivery type and order status, plus a
' module of small types used elsewhere. ChildControls walks a WPF visual tree and flattens it into
' a list. GetChildren must be the entry point, because it creates the list that the recursive
' private method then fills. The remaining classes and the structure only hold what their
' constructors or setters receive, and they don't check it.
Imports System.Windows

Public Enum OrigemComanda
    Touch
    Delivery
End Enum

Public Enum TipoComanda
    VemBuscar
    TeleEntrega
End Enum

Public Enum TipoEntrega
    Entrega
    Retirada
End Enum

''' <summary>
''' Explicit values fix each member's integer: 0 first, then steps of ten from 20 to 60. Casting to
''' or from Integer yields these numbers, so renumbering a member changes what an already stored
''' integer maps to.
''' </summary>
Public Enum Status
    AguardandoLiberacao = 0
    PedidoConfirmado = 20
    EmProducao = 30
    AguardandoRetirada = 40
    SaiuParaEntrega = 50
    Entregue = 60
End Enum

Module Classes

    Public Class ChildControls
        ''' <summary>
        ''' Each GetChildren call replaces this with a new list, so a list returned earlier is not
        ''' changed by later calls on the same instance.
        ''' </summary>
        Private lstChildren As List(Of Object)

        ''' <summary>
        ''' Returns every descendant of p_vParent in depth-first pre-order, without the parent
        ''' itself. For a parent with children A (which holds A1) and B, the result is A, A1, B. A
        ''' null parent throws ArgumentNullException. A parent with no children gives an empty list.
        ''' </summary>
        Public Function GetChildren(p_vParent As Media.Visual, p_nLevel As Int32) As List(Of Object)
            If p_vParent Is Nothing Then Throw New ArgumentNullException("p_vParent", "Element is null!")

            lstChildren = New List(Of Object)
            GetChildControls(p_vParent, p_nLevel)

            Return lstChildren
        End Function

        ''' <summary>
        ''' Each child is appended before its own children are visited, which is what makes the
        ''' order pre-order. The recursion goes as deep as the visual tree.
        ''' </summary>
        Private Sub GetChildControls(p_vParent As Media.Visual, p_nLevel As Int32)
            For i As Int32 = 0 To Media.VisualTreeHelper.GetChildrenCount(p_vParent) - 1
                Dim chVisual As Media.Visual = Media.VisualTreeHelper.GetChild(p_vParent, i)

                lstChildren.Add(chVisual)

                ' Leaves are still added to the list above; only elements that have children are
                ' descended into.
                If Media.VisualTreeHelper.GetChildrenCount(chVisual) > 0 Then
                    GetChildControls(chVisual, p_nLevel + 1)
                End If
            Next i
        End Sub
    End Class

    ''' <summary>
    ''' Holds a code and a name, both stored as given.
    ''' </summary>
    Public Class PbCSetor
        Private _mCod As Integer
        Private _mNome As String
        Public Sub New(ByVal cod As Integer, ByVal nome As String)
            _mCod = cod
            _mNome = nome
        End Sub
        Public Property Codigo As Integer
            Get
                Return _mCod
            End Get
            Set
                _mCod = Value
            End Set
        End Property
        Public Property Nome As String
            Get
                Return _mNome
            End Get
            Set
                _mNome = Value
            End Set
        End Property
    End Class

    Public Class PbCComandaBalcao2
        Private _mArquivo As String
        Private _mMesa As Integer
        Private _mLargura As Integer
        ''' <summary>
        ''' Kept as a plain Integer rather than the Status enum, so any number is accepted.
        ''' </summary>
        Private _mStatus As Integer
        Private _mCor As Media.SolidColorBrush
        Private _mDesfazer As String
        Private _mVisibility_Desfazer As String
        ''' <summary>
        ''' This initializer runs before the constructor body, which then overwrites the field with
        ''' the arrayitens argument. ArrayItens is therefore Nothing when that argument is omitted.
        ''' </summary>
        Private _mArrayItens As New ArrayList
        Private _mOrdenar As String
        Private _mComanda As Integer
        Private _mMesaInfo As String
        Private _mLiberarMesa As String
        Private _mVisibility_LiberarMesa As String
        Private _mData As Date
        ''' <summary>
        ''' Only the first eight parameters are required. Omitted optional strings become empty
        ''' strings and comanda becomes 0; every argument is stored unchanged.
        ''' </summary>
        Public Sub New(data As Date, arquivo As String, mesa As Integer, largura As Integer, status As Integer, cor As Media.SolidColorBrush, desfazer As String, visibility_Desfazer As String, Optional arrayitens As ArrayList = Nothing, Optional ordenar As String = "", Optional ByVal comanda As Integer = 0, Optional ByVal mesaInfo As String = "", Optional ByVal liberarMesa As String = "", Optional ByVal Visibility_LiberarMesa As String = "")
            _mArquivo = arquivo
            _mMesa = mesa
            _mLargura = largura
            _mStatus = status
            _mCor = cor
            _mDesfazer = desfazer
            _mVisibility_Desfazer = visibility_Desfazer
            _mArrayItens = arrayitens
            _mOrdenar = ordenar
            _mComanda = comanda
            _mMesaInfo = mesaInfo
            _mLiberarMesa = liberarMesa
            _mVisibility_LiberarMesa = Visibility_LiberarMesa
            _mData = data
        End Sub

        Public Property Arquivo As String
            Get
                Return _mArquivo
            End Get
            Set
                _mArquivo = Value
            End Set
        End Property
        Public Property Mesa As Integer
            Get
                Return _mMesa
            End Get
            Set
                _mMesa = Value
            End Set
        End Property
        Public Property Largura As Integer
            Get
                Return _mLargura
            End Get
            Set
                _mLargura = Value
            End Set
        End Property
        Public Property Status As Integer
            Get
                Return _mStatus
            End Get
            Set
                _mStatus = Value
            End Set
        End Property
        Public Property Cor As Media.SolidColorBrush
            Get
                Return _mCor
            End Get
            Set
                _mCor = Value
            End Set
        End Property

        Public Property Desfazer As String
            Get
                Return _mDesfazer
            End Get
            Set
                _mDesfazer = Value
            End Set
        End Property

        Public Property Visibility_Desfazer As String
            Get
                Return _mVisibility_Desfazer
            End Get
            Set
                _mVisibility_Desfazer = Value
            End Set
        End Property
        Public Property ArrayItens As ArrayList
            Get
                Return _mArrayItens
            End Get
            Set
                _mArrayItens = Value
            End Set
        End Property
        Public Property Ordenar As String
            Get
                Return _mOrdenar
            End Get
            Set
                _mOrdenar = Value
            End Set
        End Property
        Public Property Comanda As Integer
            Get
                Return _mComanda
            End Get
            Set
                _mComanda = Value
            End Set
        End Property
        Public Property MesaInfo As String
            Get
                Return _mMesaInfo
            End Get
            Set
                _mMesaInfo = Value
            End Set
        End Property
        Public Property LiberarMesa As String
            Get
                Return _mLiberarMesa
            End Get
            Set
                _mLiberarMesa = Value
            End Set
        End Property
        Public Property Visibility_LiberarMesa As String
            Get
                Return _mVisibility_LiberarMesa
            End Get
            Set
                _mVisibility_LiberarMesa = Value
            End Set
        End Property
        Public Property Data As Date
            Get
                Return _mData
            End Get
            Set
                _mData = Value
            End Set
        End Property
    End Class
    Public Class PbCItemObj
        Private _mCodigo As Integer
        Private _mExPrecoVenda As Decimal

        ''' <summary>
        ''' codigo is converted to Integer when stored. For example "12.6" becomes 13, and text that
        ''' isn't numeric throws InvalidCastException.
        ''' </summary>
        Public Sub New(codigo As String, exprecovenda As Decimal)
            _mCodigo = codigo
            _mExPrecoVenda = exprecovenda
        End Sub

        ''' <summary>
        ''' Reads convert the stored Integer back to text, so a code set as "007" comes back as "7".
        ''' </summary>
        Public Property Codigo As String
            Get
                Return _mCodigo
            End Get
            Set
                _mCodigo = Value
            End Set
        End Property

        Public Property ExPrecoVenda As Decimal
            Get
                Return _mExPrecoVenda
            End Get
            Set
                _mExPrecoVenda = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' As a Structure, assignment copies all three fields, so setting a property on a copy leaves
    ''' the original unchanged. Display is stored on its own and is not built from Codigo or Nome.
    ''' </summary>
    Public Structure CCodigoNome
        Private _mCodigo As Integer
        Private _mNome As String
        Private _mDisplay As String
        Sub New(codigo As Integer, nome As String, display As String)
            _mCodigo = codigo
            _mNome = nome
            _mDisplay = display
        End Sub

        Public Property Codigo As Integer
            Get
                Return _mCodigo
            End Get
            Set
                _mCodigo = Value
            End Set
        End Property

        Public Property Nome As String
            Get
                Return _mNome
            End Get
            Set
                _mNome = Value
            End Set
        End Property

        Public Property Display As String
            Get
                Return _mDisplay
            End Get
            Set
                _mDisplay = Value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' Has no constructor, so each property starts at 0 or Nothing until it is set.
    ''' </summary>
    Public Class UtensilioSetor
        Public Property Qtde As Integer
        Public Property Utensilio As String
        Public Property Setor As Integer
        Public Property SetorNome As String
        Public Property IP As String
        Public Property Porta As Integer
        Public Property MarcaModelo As String
    End Class

End Module
