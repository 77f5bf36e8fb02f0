''' <summary>
''' Qualification page of the web module for the current attendance (WEB_Qualificar navigates it).
''' Closing only hides it, as the other web windows do; with QualificarFechar set it also hides
''' itself when the page returns to home_cliente.php.
''' </summary>
Public Class WebQualifica
    Public Property QualificarFechar As Integer

    Private Sub WebQualifica_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Private Sub WebBrowser_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser.Navigated
        If QualificarFechar <> 0 And InStr(e.Url.ToString, "home_cliente.php") > 0 Then Me.Hide()
    End Sub
End Class
