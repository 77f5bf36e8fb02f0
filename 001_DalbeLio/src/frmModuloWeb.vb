' Hosts a web page inside a WebBrowser for the main form, with the screen it shows named by Tela,
' and reports results back into frmPrincipal. On load it silences browser navigation sounds for
' the whole process. Closing by the user, Enter or Esc, a minimum-size change or one particular
' page title hide the form instead of disposing it, so the same instance can be shown again.
' GetParUrl builds a query fragment from varCliente, the given clsParametros and the main form's
' status label.
Imports System.Runtime.InteropServices

Public Class frmModuloWeb
    Private NomeTela As String
    Private strParametros As String
    ' API's
     '
     Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
     Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
     '
     Private Const SC_CLOSE As Long = &HF060&
     Private Const SC_MINIMIZE As Long = &HF020&
     Private Const MF_BYCOMMAND As Long = &H0&

    ''' <summary>
    ''' Bit flags for the dwFlags argument of CoInternetSetFeatureEnabled; they can be combined with
    ''' Or.
    ''' </summary>
    Const FEATURE_DISABLE_NAVIGATION_SOUNDS = 21
    Const SET_FEATURE_ON_THREAD = &H1
    Const SET_FEATURE_ON_PROCESS = &H2
    Const SET_FEATURE_IN_REGISTRY = &H4
    Const SET_FEATURE_ON_THREAD_LOCALMACHINE = &H8
    Const SET_FEATURE_ON_THREAD_INTRANET = &H10
    Const SET_FEATURE_ON_THREAD_TRUSTED = &H20
    Const SET_FEATURE_ON_THREAD_INTERNET = &H40
    Const SET_FEATURE_ON_THREAD_RESTRICTED = &H80
    Public Declare Function CoInternetSetFeatureEnabled Lib "urlmon.dll" (ByVal FeatureEntry As Integer, ByVal dwFlags As Integer, ByVal fEnable As Integer) As Integer


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Passing -1 gives a nonzero fEnable, so the sound-suppressing feature is switched on for
        ' every browser control in the process, not just this form.
        CoInternetSetFeatureEnabled(FEATURE_DISABLE_NAVIGATION_SOUNDS, SET_FEATURE_ON_PROCESS, -1)
    End Sub

    Public Property Tela() As String
        Get
            Return NomeTela
        End Get
        Set(ByVal value As String)
            NomeTela = value
        End Set
    End Property

    Private Sub frmModuloWeb_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Each activation undoes a minimized state, so a hidden form reappears at normal size.
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' When the user closes a "powerdialing" window, closing is cancelled and the form only hides, so the same instance
    ''' stays alive while automatic dialling runs. Other screen names close normally.
    ''' </summary>
    Private Sub frmModuloWeb_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If NomeTela = "powerdialing" AndAlso e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
            e.Cancel = True
            ' Resets the main form's dialling button image to its normal look once this window is
            ' hidden.
            frmPrincipal.btnInformacao.Image = frmPrincipal.ImageList2.Images.Item("discautomatica_normal")
        ElseIf NomeTela = "perdas" Then
            ' For "perdas" the main form is notified on any close reason, and the close is not
            ' cancelled.
            frmPrincipal.WEB_VerificarPerdas(False)
        End If
    End Sub


    Private Sub frmModuloWeb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Chr(13) is Enter and Chr(27) is Escape; hiding skips the FormClosing logic.
        If (e.KeyChar = Chr(13)) Or (e.KeyChar = Chr(27)) Then
            Me.Hide()
        End If
    End Sub


    Public Property Parametros() As String
        Get
            Return strParametros
        End Get
        Set(ByVal value As String)
            strParametros = value
        End Set
    End Property

    Public Function GetParUrl(ByVal Parametros As clsParametros) As String
        ' The fragment starts with "&", so it only fits after an existing query. Text fields go
        ' through Uri.EscapeDataString after appending "" to turn Nothing into an empty string;
        ' Booleans become "PAUSA"/empty or 1/0, and VC keeps the first 8 characters of the
        ' version.
        Return "&CG=" & varCliente.CodGrupo & _
        "&CA=" & varCliente.CodAgente & _
        "&AP=" & Uri.EscapeDataString(varCliente.Apelido & "") & _
        "&PP=" & Parametros.PortaIntegracao & _
        "&RA=" & Parametros.Ramal & _
        "&LE=" & Parametros.LinhaExterna & _
        "&OP=" & varCliente.OperadoraPadrao & _
        "&PS=" & Parametros.PortaPhoenixServer & _
        "&IP=" & varCliente.IPCliente & _
        "&PA=" & IIf(varCliente.PausaProdutiva = True, "PAUSA", "") & _
        "&ER=" & Uri.EscapeDataString(frmPrincipal.lblMensagem.Text & "") & _
        "&BP=" & IIf(Parametros.AgentePausa = True, 1, 0) & _
        "&VC=" & Mid(Application.ProductVersion, 1, 8) & _
        "&PH=" & Uri.EscapeDataString(Application.StartupPath & "")
    End Function

    Private Sub WebBrowser_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted

    End Sub


    Private Sub frmModuloWeb_MinimumSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MinimumSizeChanged
        Me.WindowState = FormWindowState.Normal
        ' Normal state is set before hiding so the next Show does not open minimized.
        Me.Hide()
    End Sub

    Private Sub WebBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser.DocumentTitleChanged
        ' One title sets WEB_OK on the main form; the dialling-shutdown title hides this form.
        If (WebBrowser.DocumentTitle = "Call Center LanmeZo") Then
            frmPrincipal.WEB_OK = True
        ElseIf (WebBrowser.DocumentTitle = "PowerDialing - Desligando Discagem") Then
            Me.Hide()
        End If
    End Sub

End Class
