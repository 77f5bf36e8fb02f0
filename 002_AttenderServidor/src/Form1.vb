''' <summary>
''' Runs a background worker that calls clsServidor.Servidor over and over, from form load until the
''' form closes. FinalizaThread is the stop flag the form and the worker share. Load clears it
''' before starting the thread, FormClosed sets it, and the worker logs whether it stopped by
''' request or after an exception.
''' </summary>
Public Class Form1
    Dim thServidor As New System.Threading.Thread(AddressOf Servidor)

    Public FinalizaThread As Boolean

    Public Sub Monitora(ByVal c As Collection)

    End Sub
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyClass.FormClosed
        FinalizaThread = True
        End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        FinalizaThread = False
        thServidor.Start()
    End Sub

    Public Sub Servidor()
        Dim o As New clsServidor
        Try
            ' An exception leaves the loop at once. The flag alone then decides the logged text,
            ' so an exception raised after closing is logged as a user stop.
            Do Until FinalizaThread
                o.Servidor()
            Loop
        Catch ex As Exception
        End Try
        o = Nothing
        Dim l As New clsLog()
        l.LogErro(Nothing, "Servidor", IIf(FinalizaThread, "Finalizado pelo Usuário", "Falha, Sistema Finalizado"))
    End Sub
    Public Delegate Sub RamalMon(ByVal Ramal As Object)

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim a As clsDraravo = colCentral.Item(1)
        Dim RetCMD = a.EnviaDadosCentral(a.SystemStatus(clsDraravo.Enum_SystemStatus.normal))
        If Not IsNothing(RetCMD) Then
            MsgBox("oi")
        End If
    End Sub
End Class
