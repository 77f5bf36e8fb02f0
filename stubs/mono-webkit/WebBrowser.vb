' STAND-IN for a browser engine (a renderer, not rebuilt here). Mono's WebBrowser control has no
' engine on Linux; with MONO_BROWSER_ENGINE=webkit it loads mono-webkit.dll beside the program and
' creates Mono.WebKit.WebBrowser. This engine draws nothing: Navigate fetches the address over
' HTTP (following redirects) and hands WinForms the page's HTML, its <title> and the final
' address with the load events, so that ReadyState reaches Complete and the program's Navigated,
' DocumentCompleted and DocumentTitleChanged handlers run. A fetch that fails still completes, as
' an empty page. Only the members WinForms calls for that answer; any other throws
' NotSupportedException.
' Visual Basic can't implement IWebBrowser (its CreateNewWindow event returns a value), so the
' engine answers the interfaces' calls by name, behind a RealProxy for each interface.
Imports System.Net
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports System.Windows.Forms
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    ''' <summary>The type Mono creates; the attribute hands out the engine in its place.</summary>
    <Motor>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class MotorAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return CType(New Motor().Navegador, MarshalByRefObject)
        End Function
    End Class

    ''' <summary>One interface of the engine: each call is answered by the engine, by name.</summary>
    Friend Class Face
        Inherits RealProxy
        Private ReadOnly motor As Motor
        ' the interface's name (Mono proxies an interface as MarshalByRefObject)
        Private ReadOnly nome As String

        Public Sub New(ByVal tipo As Type, ByVal motor As Motor)
            MyBase.New(tipo)
            Me.motor = motor
            nome = tipo.Name
        End Sub

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim construcao As IConstructionCallMessage = TryCast(msg, IConstructionCallMessage)
            If construcao IsNot Nothing Then Return EnterpriseServicesHelper.CreateConstructionReturnMessage(construcao, CType(GetTransparentProxy(), MarshalByRefObject))
            Dim chamada As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Try
                Return New ReturnMessage(motor.Responde(nome & "." & chamada.MethodName, chamada.Args), Nothing, 0, chamada.LogicalCallContext, chamada)
            Catch ex As System.Exception
                Return New ReturnMessage(ex, chamada)
            End Try
        End Function
    End Class

    Friend Class Motor
        Public ReadOnly Navegador, Navegacao, Documento, Elemento As Object
        Private ReadOnly eventos As New Dictionary(Of String, [Delegate])
        Private controle As System.Windows.Forms.WebBrowser
        Private html As String = ""
        Private titulo As String = ""
        Private endereco As String
        ' the navigation whose page is awaited: a page asked for before it comes too late
        Private pedido As Integer
        Private desligado As Boolean

        Public Sub New()
            Navegador = New Face(GetType(IWebBrowser), Me).GetTransparentProxy()
            Navegacao = New Face(GetType(INavigation), Me).GetTransparentProxy()
            Documento = New Face(GetType(IDocument), Me).GetTransparentProxy()
            Elemento = New Face(GetType(IElement), Me).GetTransparentProxy()
        End Sub

        Public Function Responde(ByVal membro As String, ByVal args() As Object) As Object
            Select Case membro
                Case "IWebBrowser.Load"
                    controle = CType(Control.FromHandle(CType(args(0), IntPtr)), System.Windows.Forms.WebBrowser)
                    Return True
                Case "IWebBrowser.Activate", "IWebBrowser.Deactivate", "IWebBrowser.Resize", "IWebBrowser.FocusOut"
                    Return Nothing      ' nothing is drawn
                Case "IWebBrowser.Shutdown"
                    desligado = True
                    Return Nothing
                Case "IWebBrowser.get_Navigation"
                    Return Navegacao
                Case "IWebBrowser.get_Document"
                    Return If(endereco Is Nothing, Nothing, Documento)
                Case "INavigation.Reload"
                    ' Mono's control asks for it whenever its Enabled changes (a dialog opens or
                    ' closes), where Internet Explorer reloads nothing: the page held stays
                    Return Nothing
                Case "INavigation.Go"
                    If args.Length = 1 AndAlso TypeOf args(0) Is String Then
                        Vai(CStr(args(0)))
                        Return Nothing
                    End If
                Case "IDocument.get_DocumentElement"
                    Return Elemento
                Case "IDocument.get_Title"
                    Return titulo
                Case "IDocument.get_Url"
                    Return endereco
                Case "IElement.get_OuterHTML"
                    Return html
            End Select
            If membro.StartsWith("IWebBrowser.add_") Or membro.StartsWith("IWebBrowser.remove_") Then
                Dim nome As String = membro.Substring(membro.IndexOf("_"c) + 1)
                Dim atual As [Delegate] = Nothing
                eventos.TryGetValue(nome, atual)
                eventos(nome) = If(membro.Contains(".add_"), [Delegate].Combine(atual, CType(args(0), [Delegate])), [Delegate].Remove(atual, CType(args(0), [Delegate])))
                Return Nothing
            End If
            Throw New NotSupportedException(membro)
        End Function

        Private Function Evento(ByVal nome As String) As [Delegate]
            Dim d As [Delegate] = Nothing
            eventos.TryGetValue(nome, d)
            Return d
        End Function

        ''' <summary>Navigation starts at once; the page is fetched on a thread of its own.</summary>
        Private Sub Vai(ByVal url As String)
            pedido += 1
            Dim este As Integer = pedido
            CType(Evento("LoadStarted"), LoadStartedEventHandler)?.Invoke(Navegador, New LoadStartedEventArgs(url, ""))
            Dim leitura As New Threading.Thread(Sub() Busca(url, este))
            leitura.IsBackground = True
            leitura.Start()
        End Sub

        Private Sub Busca(ByVal url As String, ByVal este As Integer)
            Dim pagina As String = "", final As String = url
            Try
                Using resposta As WebResponse = WebRequest.Create(url).GetResponse()
                    final = resposta.ResponseUri.ToString()
                    Using leitor As New IO.StreamReader(resposta.GetResponseStream())
                        pagina = leitor.ReadToEnd()
                    End Using
                End Using
            Catch ex As System.Exception
                ' the page can't be had: it completes empty
            End Try
            Try
                controle.BeginInvoke(Sub() Carrega(este, final, pagina))
            Catch ex As System.Exception
                ' the control is gone
            End Try
        End Sub

        ''' <summary>On the control's thread: the page arrives, then WinForms is told of it.</summary>
        Private Sub Carrega(ByVal este As Integer, ByVal final As String, ByVal pagina As String)
            If este <> pedido Or desligado Then Exit Sub
            html = pagina
            endereco = final
            Dim achado As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(pagina, "<title[^>]*>(.*?)</title>", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            titulo = If(achado.Success, WebUtility.HtmlDecode(achado.Groups(1).Value.Trim()), "")
            CType(Evento("LoadCommited"), LoadCommitedEventHandler)?.Invoke(Navegador, New LoadCommitedEventArgs(final))
            CType(Evento("LoadFinished"), LoadFinishedEventHandler)?.Invoke(Navegador, New LoadFinishedEventArgs(final))
            ' Mono's WebBrowser never raises DocumentTitleChanged: the title is told here, once the
            ' control's document (which its DocumentTitle reads) can be had
            If desligado Or este <> pedido Then Exit Sub
            If controle.Document IsNot Nothing Then
                GetType(System.Windows.Forms.WebBrowser).GetMethod("OnDocumentTitleChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(controle, New Object() {EventArgs.Empty})
            End If
        End Sub
    End Class
End Namespace
