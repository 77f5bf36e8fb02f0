''' <summary>
''' Licence splash: the company and the licensed modules from the server's event 0;10
''' (name; address; city; state; zip; tax id; state registration; e-mail; then module; licences
''' pairs). SetPacote keeps the last packet; the window shows it when it opens.
''' </summary>
Public Class frmSplash
    Private colSplash As Collection

    Public Sub SetPacote(ByVal colPacote As Collection)
        colSplash = colPacote
        If Me.Visible Then MostraPacote()
    End Sub

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MostraPacote()
    End Sub

    Private Sub MostraPacote()
        lblEmpresa.Text = ""
        lsvModulos.Items.Clear()
        If IsNothing(colSplash) Then Exit Sub
        Dim i As Integer
        For i = 3 To Math.Min(10, colSplash.Count)
            lblEmpresa.Text &= colSplash(i) & vbCrLf
        Next
        For i = 11 To colSplash.Count - 1 Step 2
            lsvModulos.Items.Add(colSplash(i)).SubItems.Add(colSplash(i + 1))
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
