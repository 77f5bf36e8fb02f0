''' <summary>
''' Shows a web page in a WebBrowser and hides itself instead of closing, reporting to frmPrincipal
''' along the way. Tela decides how a user close is handled. For "powerdialing" it resets
''' frmPrincipal's information button image, and for "perdas" it calls
''' frmPrincipal.WEB_VerificarPerdas(False); in both cases the form is hidden and the close is
''' cancelled. Enter, Escape and any MinimumSize change also just hide it. GetParUrl builds a
''' query-string fragment from varCliente, the given clsParametros and application data, and a
''' matching page title sets frmPrincipal.WEB_OK.
''' </summary>
Public Class frmWebPerdas

    ''' <summary>
    ''' Backs Tela and is compared case-sensitively with "powerdialing" and "perdas" when closing;
    ''' any other value, including Nothing, lets a user close go ahead.
    ''' </summary>
    Private NomeTela As String
    Private strParametros As String

    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    Private Const SC_CLOSE As Long = &HF060&
    Private Const SC_MINIMIZE As Long = &HF020&
    Private Const MF_BYCOMMAND As Long = &H0

    Public Property Tela() As String
        Get
            Tela = NomeTela
        End Get
        Set(ByVal Valor As String)
            NomeTela = Valor
        End Set
    End Property

    ''' <summary>
    ''' WindowState 0 is FormWindowState.Normal, so every activation undoes a minimize or maximize.
    ''' </summary>
    Private Sub frmWebPerdas_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        '********************************************************************************
        'Propósito: Bloqueia movimento da janela
        '********************************************************************************
        Me.WindowState = 0
    End Sub

    Private Sub frmWebPerdas_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '********************************************************************************
        'Propósito: Impede que a tela seja fechada, apenas ocultando-a.
        '********************************************************************************
        If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        ' Only user closes get here; Application.Exit, Windows shutdown and other close reasons
        ' return early so the form can really close.
        If NomeTela = "powerdialing" Then
            Me.Hide()
            ' Cancelling keeps the form and its WebBrowser alive, so a later Show reuses the same
            ' instance and page.
            e.Cancel = True
            ' Sets frmPrincipal's information button to the image stored under the key
            ' "discautomatica_normal" in ImageList2.
            frmPrincipal.btnInformacao.Image = frmPrincipal.ImageList2.Images("discautomatica_normal")
        ElseIf NomeTela = "perdas" Then
            Me.Hide()
            e.Cancel = True
            ' Runs after the hide and cancel, so the main window is told with False once the form
            ' is already out of sight.
            frmPrincipal.WEB_VerificarPerdas(False)
        End If
    End Sub

    Private Sub frmWebPerdas_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        '********************************************************************************
        'Propósito: Ao pressionar ENTER libera o CLIENT
        '********************************************************************************
        If e.KeyChar = ChrW(13) Or e.KeyChar = ChrW(27) Then
            ' ChrW(13) is Enter and ChrW(27) is Escape; hiding here skips FormClosing, so neither
            ' the button reset nor WEB_VerificarPerdas runs.
            Me.Hide()
        End If
    End Sub

    Public Property Parametros() As String
        Get
            Parametros = strParametros
        End Get
        Set(ByVal Valor As String)
            strParametros = Valor
        End Set
    End Property

    '******************************************************************************
    'Propósito: Repassa parametros URL para o browser
    '******************************************************************************
    Function GetParUrl(ByVal Parametros As clsParametros) As String
        ' Every pair starts with "&", so the result is appended to a URL that already has a query.
        ' Only AP, ER and PH are escaped, and the other values go in raw. VC keeps the first 8
        ' characters of ProductVersion, so "1.2.345.6789" becomes "1.2.345.". BP is 1 or 0, and PA
        ' is either "PAUSA" or nothing.
        Return _
            "&CG=" & varCliente.CodGrupo &
            "&CA=" & varCliente.CodAgente &
            "&AP=" & Uri.EscapeDataString(varCliente.Apelido & "") &
            "&PP=" & Parametros.PortaIntegracao &
            "&RA=" & Parametros.Ramal &
            "&LE=" & Parametros.LinhaExterna &
            "&OP=" & varCliente.OperadoraPadrao &
            "&PS=" & Parametros.PortaPhoenixServer &
            "&IP=" & varCliente.IPCliente &
            "&PA=" & IIf(varCliente.PausaProdutiva, "PAUSA", "") &
            "&ER=" & Uri.EscapeDataString(frmPrincipal.lblMensagem.Text) &
            "&BP=" & IIf(Parametros.AgentePausa, 1, 0) &
            "&VC=" & Mid(Application.ProductVersion, 1, 8) &
            "&PH=" & Uri.EscapeDataString(Application.StartupPath)
    End Function

    Private Sub WebBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted

    End Sub

    Private Sub frmWebPerdas_MinimumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MinimumSizeChanged
        '********************************************************************************
        'Propósito: Volta o tamanho minímo para o tamanho original quando o MINIMUM SIZE
        'é alterado. Esta situação ocorre quando um MODAL é disparado
        '********************************************************************************
        Me.WindowState = 0
        ' Returning to Normal and then hiding means any change to MinimumSize takes the form off
        ' screen.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The title must match exactly, case included; this handler only ever sets WEB_OK to True.
    ''' </summary>
    Private Sub WebBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser.DocumentTitleChanged
        '********************************************************************************
        'Propósito: Verifica se a página já foi carregada ao mudar a tela.
        '********************************************************************************
        If WebBrowser.DocumentTitle = "Call Center LanmeZo" Then frmPrincipal.WEB_OK = True
    End Sub

End Class
