' Stand-in for CentralCompumate.Net.Connection (the maker's data library cannot be had here).
' The program only creates one; all its data goes through the service.
Public Class Connection
End Class
