' STAND-IN: Internet Explorer's COM automation object (SHDocVw.InternetExplorer), which only
' Windows has. It keeps the window settings it is given and records the address it is asked to
' open (LocationURL, and LastNavigated for whoever opened it); no page is drawn.
Namespace SHDocVw
    Public Class InternetExplorer
        Public Shared Property LastNavigated As String

        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property ToolBar As Integer
        Public Property AddressBar As Boolean
        Public Property Resizable As Boolean
        Public Property Visible As Boolean
        Public Property LocationURL As String

        Public Sub Navigate(ByVal URL As String)
            LocationURL = URL
            LastNavigated = URL
        End Sub
    End Class
End Namespace
