''' <summary>
''' Hosts a WebBrowser that trades text with web pages. GetParUrl builds query values from the agent
''' and settings, and each finished document has the text between its first &lt;PRE&gt; and
''' &lt;/PRE&gt; tags copied into GetRetornoWEB. WaitForPageLoad blocks its caller by pumping
''' messages until PageWaiter sees a complete document; the two share the pageready flag. Title
''' changes either set WEB_OK on frmPrincipal or hide the form.
''' </summary>
Public Class frmWEBCTI

    ' Aguarda página carregar
    Private Sub WaitForPageLoad()
        ' The handler is attached on each call, and PageWaiter detaches it once the page is done,
        ' so repeated waits never stack handlers.
        AddHandler WebBrowser.DocumentCompleted, _
                    AddressOf PageWaiter
        ' DoEvents keeps the UI thread dispatching events, which is what lets DocumentCompleted
        ' reach PageWaiter while this loop spins.
        Do Until pageready
            System.Windows.Forms.Application.DoEvents()
        Loop
        ' The flag is reset so the next wait does not return at once.
        pageready = False
    End Sub

    Private Sub PageWaiter(ByVal sender As Object, _
         ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        ' DocumentCompleted can fire while the browser is not yet Complete. Those events are
        ' ignored and the wait goes on.
        If WebBrowser.ReadyState = WebBrowserReadyState.Complete Then
            pageready = True
            RemoveHandler WebBrowser.DocumentCompleted, _
                AddressOf PageWaiter
        End If
    End Sub

    Private Property pageready As Boolean = False

    Private strNomeTela As String
    Public Property Tela() As String
        Get
            Return strNomeTela
        End Get
        Set(ByVal Value As String)
            strNomeTela = Value
        End Set
    End Property

    Private strParametros As String
    Public Property Parametros() As String
        Get
            Return strParametros
        End Get
        Set(ByVal Value As String)
            strParametros = Value
        End Set
    End Property

    Private strGetRetornoWEB As String
    Public Property GetRetornoWEB() As String
        Get
            Return strGetRetornoWEB
        End Get
        Set(ByVal Value As String)
            strGetRetornoWEB = Value
        End Set
    End Property

    Private strAtivarLOG As String
    Public Property AtivarLOG() As String
        Get
            Return strAtivarLOG
        End Get
        Set(ByVal Value As String)
            strAtivarLOG = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a fragment that starts with "&amp;", so it is appended to an existing query string.
    ''' Only AP, ER and PH are URL-escaped.
    ''' </summary>
    Public Function GetParUrl(ByVal Parametros As clsParametros) As String
        GetParUrl = "&CG=" & varCliente.CodGrupo & _
                    "&CA=" & varCliente.CodAgente & _
                    "&AP=" & Uri.EscapeDataString(varCliente.Apelido & "") & _
                    "&PP=" & Parametros.PortaIntegracao & _
                    "&RA=" & Parametros.Ramal & _
                    "&LE=" & Parametros.LinhaExterna & _
                    "&OP=" & varCliente.OperadoraPadrao & _
                    "&PS=" & Parametros.PortaPhoenixServer & _
                    "&IP=" & varCliente.IPCliente & _
                    "&PA=" & IIf(varCliente.PausaProdutiva, "PAUSA", "") & _
                    "&ER=" & Uri.EscapeDataString(frmPrincipal.lblMensagem.Text & "") & _
                    "&BP=" & IIf(Parametros.AgentePausa, 1, 0) & _
                    "&VC=" & Application.ProductVersion & _
                    "&PH=" & Uri.EscapeDataString(Application.StartupPath & "")
    End Function

    Private Sub WebBrowser_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted
        Try
            Dim strTextoRecebido As String
            Dim intInicioParse As Integer
            Dim intFimParse As Integer

            ' The text is upper-cased first, so the tag search is case-insensitive and the stored
            ' result is upper case too.
            strTextoRecebido = UCase(Me.WebBrowser.DocumentText)
            intInicioParse = InStr(strTextoRecebido, "<PRE>")
            intFimParse = InStr(strTextoRecebido, "</PRE>")
            ' InStr is 1-based. For "<PRE>OK</PRE>" the start is 1 and the end is 8, so Mid takes
            ' 8-1-5=2 characters from position 6, giving "OK". With either tag missing, the
            ' previous value is kept.
            If intInicioParse > 0 And intFimParse > 0 Then Me.strGetRetornoWEB = Mid(strTextoRecebido, intInicioParse + 5, intFimParse - intInicioParse - 5)

            ' Carriage returns, tabs and line feeds are removed so a multi-line block becomes one
            ' line.
            Me.strGetRetornoWEB = Replace(Me.strGetRetornoWEB, Chr(13), "")
            Me.strGetRetornoWEB = Replace(Me.strGetRetornoWEB, Chr(13) & Chr(10), "")
            Me.strGetRetornoWEB = Replace(Me.strGetRetornoWEB, Chr(9), "")
            Me.strGetRetornoWEB = Replace(Me.strGetRetornoWEB, Chr(10), "")

            Me.strGetRetornoWEB = Trim(Me.strGetRetornoWEB)
        Catch ex As Exception
            ' Errors are logged and not raised, so GetRetornoWEB may hold a partly cleaned value.
            LogStep("ERRO => WebBrowser_DocumentCompleted(Exception) => " & ex.Message, Nothing)
        End Try
    End Sub

    Private Sub WebBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser.DocumentTitleChanged
        ' Titles are compared exactly and case-sensitively.
        If WebBrowser.DocumentTitle = "Call Center LanmeZo" Then
            frmPrincipal.WEB_OK = True
        ElseIf WebBrowser.DocumentTitle = "PowerDialing - Desligando Discagem" Then
            Me.Hide()
        End If
    End Sub

End Class
