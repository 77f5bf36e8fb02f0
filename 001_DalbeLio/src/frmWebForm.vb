''' <summary>
''' Web-page window whose behaviour depends on NomeTela: "powerdialing" hides instead of closing,
''' "filaespera" is disposed when the page returns to home_cliente.php, and other names are hidden
''' on that page.
''' </summary>
Public Class frmWebForm
    Public NomeTela As String
    Private strParametros As String

    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    Private Const SC_CLOSE As Long = &HF060&
    Private Const SC_MINIMIZE As Long = &HF020&
    Private Const MF_BYCOMMAND As Long = &H0


    Function RemoveXButton(ByVal iHWND As Integer) As Integer
        Dim iSysMenu As Integer

        iSysMenu = GetSystemMenu(iHWND, 0)
        ' A wFlags of 0 equals MF_BYCOMMAND, so SC_MINIMIZE is read as a command ID rather than a
        ' menu position. The menu edited is always this form's own.
        RemoveMenu(GetSystemMenu(Me.Handle, 0), SC_MINIMIZE, 0&)

    End Function

    Public Property Tela() As String
        Get
            Tela = NomeTela
        End Get
        Set(ByVal Valor As String)
            NomeTela = Valor
        End Set
    End Property


    ''' <summary>
    ''' WindowState 0 is FormWindowState.Normal, so every activation restores the window from
    ''' minimized or maximized.
    ''' </summary>
    Private Sub frmWebForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        '********************************************************************************
        'Propósito: Bloqueia movimento da janela
        '********************************************************************************
        Me.WindowState = 0
    End Sub

    ''' <summary>
    ''' Only "powerdialing" cancels a user's close. "perdas" tells the main window and then lets the
    ''' close go ahead, and any other name closes normally.
    ''' </summary>
    Private Sub frmWebForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '********************************************************************************
        'Propósito: Impede que a tela seja fechada, apenas ocultando-a.
        '********************************************************************************
        If NomeTela = "powerdialing" AndAlso e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
            e.Cancel = True
        ElseIf NomeTela = "perdas" Then
            frmPrincipal.WEB_VerificarPerdas(False)
        End If
    End Sub

    ''' <summary>
    ''' 13 is Enter and 27 is Escape; both only hide the form. KeyPreview is on in the designer, so
    ''' the form sees keys before its controls do.
    ''' </summary>
    Private Sub frmWebForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        '********************************************************************************
        'Propósito: Ao pressionar ENTER libera o CLIENT
        '********************************************************************************
        If e.KeyChar = ChrW(13) Or e.KeyChar = ChrW(27) Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' The system-menu change is made only for "powerdialing", once, at load.
    ''' </summary>
    Private Sub frmWebForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '********************************************************************************
        'Propósito: Inicializa módulo WEB
        '********************************************************************************
        If NomeTela = "powerdialing" Then
            Dim iSysMenu As Integer = RemoveXButton(Me.Handle)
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
            "&ER=" & Uri.EscapeDataString(frmPrincipal.lblMensagem.Text & "") &
            "&BP=" & IIf(Parametros.AgentePausa, 1, 0) &
            "&VC=" & Mid(Application.ProductVersion, 1, 8) &
            "&PH=" & Uri.EscapeDataString(Application.StartupPath & "")
    End Function

    ''' <summary>
    ''' Any change to MinimumSize returns the form to Normal and hides it.
    ''' </summary>
    Private Sub frmWebForm_MinimumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MinimumSizeChanged
        '********************************************************************************
        'Propósito: Volta o tamanho minímo para o tamanho original quando o MINIMUM SIZE
        'é alterado. Esta situação ocorre quando um MODAL é disparado
        '********************************************************************************
        Me.WindowState = 0
        Me.Hide()
    End Sub

    Private Sub WebBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser.DocumentTitleChanged
        '********************************************************************************
        'Propósito: Verifica se a página já foi carregada ao mudar a tela.
        '********************************************************************************
        Dim str As String = WebBrowser.Url.ToString
        ' InStr is a substring test, so any URL containing home_cliente.php, including one in the
        ' query, counts as the home page.
        If InStr(str, "home_cliente.php") > 0 Then
            If Tela = "filaespera" Then
                ' After Dispose this instance can't be shown again, so callers must create a new
                ' form for "filaespera".
                Me.Dispose()
            Else
                Me.Hide() 'Ao sair da tela EM FILA esconde o modulo WEB
            End If

        End If
    End Sub

End Class
