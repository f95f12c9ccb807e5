Partial Public Class PrincipalWindow
    Inherits System.Windows.Window
End Class
