''' <summary>
''' Web page host for agenda, lost calls, power dialing and waiting-queue screens. For the named
''' screens, closing hides the form so the same instance is shown again later.
''' </summary>
Public Class frmWebAgenda

    Public NomeTela As String

    Private strParametros As String

    'Retira o X - Começo
    Const SC_CLOSE As Long = &HF060
    Const SC_MINIMIZE As Long = &HF020 'Minization
    Const MF_BYCOMMAND As Long = &H0
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' Removes the minimize entry from this form's own system menu, using Me.Handle.
    ''' </summary>
    Public Function RemoveXButton(ByVal iHWND As Integer) As Integer

        Dim hMenu As Integer, sResult As Integer
        'hMenu= the menu handle of the window you are affecting
        'sResult = the Api result. Important to note if
        '          you are removing a &H10000 item that the
        '          original x size value of the window will not change!!!!!

        hMenu = GetSystemMenu(iHWND, 0)

        sResult = RemoveMenu(GetSystemMenu(Me.Handle, 0), SC_MINIMIZE, MF_BYCOMMAND) 'remove the minimize button
    End Function

    Public Property Tela() As String
        Get
            Return NomeTela
        End Get
        Set(ByVal Value As String)
            NomeTela = Value
        End Set
    End Property

    Private Sub frmWebAgenda_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Matches NomeTela exactly and case-sensitively. For these three screens a user close is
    ''' cancelled and the form hidden. For lost calls and agenda the main form then rechecks them.
    ''' Any other screen closes normally.
    ''' </summary>
    Private Sub frmWebAgenda_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        If NomeTela = "powerdialing" Then
            Me.Hide()
            e.Cancel = True
        ElseIf NomeTela = "perdas" Then
            Me.Hide()
            e.Cancel = True
            frmPrincipal.WEB_VerificarPerdas(False)
        ElseIf NomeTela = "agenda" Then
            Me.Hide()
            e.Cancel = True
            frmPrincipal.WEB_VerificarAgenda()
        End If
    End Sub

    Private Sub frmWebAgenda_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter or Escape only hides the form, so the rechecks in FormClosing do not run.
        If e.KeyChar = Chr(13) Or e.KeyChar = Chr(27) Then Me.Hide()
    End Sub

    ''' <summary>
    ''' NomeTela must be set before the first Show, because Load runs only once.
    ''' </summary>
    Private Sub frmWebAgenda_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If NomeTela = "powerdialing" Then
            Me.RemoveXButton(Me.Handle)
        End If
    End Sub

    Public Property Parametros() As String
        Get
            Return strParametros
        End Get
        Set(ByVal Value As String)
            strParametros = Value
        End Set
    End Property

    ''' <summary>
    ''' Query fragment starting with "&amp;", so it must follow an existing query string. AP, ER
    ''' and PH are URL-encoded. PA is "PAUSA" or empty and BP is 1 or 0, e.g.
    ''' "&amp;CG=5&amp;CA=12&amp;...&amp;PA=&amp;...&amp;BP=0...".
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

    Private Sub frmWebAgenda_MinimumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MinimumSizeChanged
        Me.WindowState = FormWindowState.Normal
        Me.Hide()
    End Sub

    Private Sub WebBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser.DocumentTitleChanged
        ' Reaching home_cliente.php means the page is finished. The waiting-queue form is disposed
        ' and cannot be shown again. The others are kept hidden for reuse.
        If InStr(Me.WebBrowser.Url.ToString, "home_cliente.php") > 0 Then
            If Me.Tela = "filaespera" Then
                Me.Dispose()
            Else
                Me.Hide()
            End If
        End If
    End Sub

End Class
