' STAND-IN for the system's web module, a separate web application that is not in this repository.
' It answers, on loopback, what the agent's desktop asks of ModuloWEB, from the database:
' - att_phoenix.php?cmd=agente&cg=&ca= (the clock): one <PRE> line, the agent's recording limit,
'   power-dialing refresh, maximum receptive time, pending agenda count, pause by request and
'   station backup, from its own tables (tabelas.sql beside it);
' - cmd=agenda&cg=&ca=: the agent's pending agenda count; cmd=perdas: the calls abandoned today
'   (the server's cti_chamada rows);
' - every page the desktop opens (att_phoenix.php by its KEY, agenda/index.php, logout.php): a plain
'   page with the title the desktop waits for, naming the page and the agent, number or attendance
'   it was asked for; cmd=cancelar has the power dialing's closing title, and a pause request (SP)
'   is stored for supervision.
' Each request it answers is written to standard output (its log).
' Usage: mono ModuloWeb.exe <port> <ODBC connection string>
Module ModuloWeb
    Private strConexao As String

    ' the pages the desktop opens, by the key it asks them with
    Private ReadOnly Paginas As New Dictionary(Of String, String) From {
        {"YOUR_ATT_KEY", "Informações do contato"},
        {"YOUR_ACCESS_KEY", "Relatório de atendimentos"},
        {"YOUR_RAMAIS_KEY", "Lista de ramais"},
        {"F52eMsKVRB17aYfS-IdzEIkP2e9pxq-5", "Fila de espera"},
        {"Ksl0sZ9KQ0PEtY1xVc5CxF15OnWu80IC", "Ligações perdidas"},
        {"d5HN4TTaNR2g35vdhP17KcZz-UXdYufS2B4DOymS--zZPYGJ", "Qualificação"},
        {"fX8VjbP6o8PhVH1q_fBYHm7qGry_BhtZUfSynQ..", "Solicitação de pausa"}}

    Sub Main(ByVal args() As String)
        strConexao = args(1)
        Dim escuta As New HttpListener
        escuta.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        escuta.Start()
        Console.WriteLine("web module stand-in on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim contexto As HttpListenerContext = escuta.GetContext()
            Try
                Responde(contexto)
            Catch ex As Exception
                Console.WriteLine("erro: " & ex.Message)
                contexto.Response.StatusCode = 500
                contexto.Response.Close()
            End Try
        Loop
    End Sub

    Private Sub Responde(ByVal contexto As HttpListenerContext)
        Dim q As Specialized.NameValueCollection = contexto.Request.QueryString
        Dim caminho As String = "/" & contexto.Request.Url.AbsolutePath.ToLower().TrimStart("/"c)
        Console.WriteLine(Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & contexto.Request.RawUrl)
        Dim titulo As String = "Call Center LanmeZo"
        Dim corpo As String
        Dim grupo As Integer = CInt(Val(q("cg"))), agente As Integer = CInt(Val(q("ca")))
        Dim agenda As String = "SELECT COUNT(*) FROM web_agenda WHERE CodGrupo=? AND CodAgente=? AND Concluido='N'"
        If caminho = "/att_phoenix.php" And q("cmd") = "agente" Then
            Dim ajustes As String = Consulta("SELECT CONCAT_WS(';', TempoGravacao, RefreshPowerDialing, TempoMaximoReceptivo, '', SolicitarPausa, BackupEstacao) FROM web_agente WHERE CodGrupo=? AND CodAgente=?", grupo, agente)
            Dim campos() As String = If(ajustes, "0;0;0;;0;0").Split(";"c)
            campos(3) = Consulta(agenda, grupo, agente)
            corpo = "<pre>" & String.Join(";", campos) & "</pre>"
        ElseIf caminho = "/att_phoenix.php" And q("cmd") = "agenda" Then
            corpo = "<pre>" & Consulta(agenda, grupo, agente) & "</pre>"
        ElseIf caminho = "/att_phoenix.php" And q("cmd") = "perdas" Then
            corpo = "<pre>" & Consulta("SELECT COUNT(*) FROM cti_chamada WHERE Abandonada='S' AND HoraEntrada >= CURDATE()") & "</pre>"
        Else
            Dim nome As String = caminho
            If caminho = "/agenda/index.php" Then
                nome = "Agenda"
            ElseIf caminho = "/logout.php" Then
                nome = "Saída do agente"
            ElseIf q("KEY") IsNot Nothing AndAlso Paginas.ContainsKey(q("KEY")) Then
                nome = Paginas(q("KEY"))
            End If
            If q("SP") IsNot Nothing Then
                Consulta("INSERT INTO web_solicitacao_pausa (CodGrupo, CodAgente, Apelido, CodMotivo, DataHora) VALUES (?, ?, ?, ?, NOW())", CInt(Val(q("CG"))), CInt(Val(q("CA"))), q("AP"), CInt(Val(q("SP"))))
                nome &= " (motivo " & q("SP") & ")"
            End If
            If q("cmd") = "cancelar" Then titulo = "PowerDialing - Desligando Discagem"
            corpo = "<h1>" & WebUtility.HtmlEncode(nome) & "</h1><p>Agente " & WebUtility.HtmlEncode(q("AP")) &
                    " (grupo " & WebUtility.HtmlEncode(q("CG")) & ", ramal " & WebUtility.HtmlEncode(q("RA")) & ")" &
                    If(q("ID") <> "", ", atendimento " & WebUtility.HtmlEncode(q("ID")), "") &
                    If(q("FN") <> "", ", número " & WebUtility.HtmlEncode(q("FN")), "") & "</p>"
        End If
        Dim pagina() As Byte = Text.Encoding.UTF8.GetBytes("<html><head><title>" & titulo & "</title></head><body>" & corpo & "</body></html>")
        contexto.Response.ContentType = "text/html; charset=utf-8"
        contexto.Response.OutputStream.Write(pagina, 0, pagina.Length)
        contexto.Response.Close()
    End Sub

    ''' <summary>Runs the SQL with its values as parameters; the first column of the first row, as text.</summary>
    Private Function Consulta(ByVal sql As String, ByVal ParamArray valores() As Object) As String
        Using conexao As New OdbcConnection(strConexao)
            conexao.Open()
            Using comando As New OdbcCommand(sql, conexao)
                For Each valor As Object In valores
                    comando.Parameters.AddWithValue("?", valor)
                Next
                Dim resultado As Object = comando.ExecuteScalar()
                Return If(resultado Is Nothing OrElse IsDBNull(resultado), Nothing, resultado.ToString())
            End Using
        End Using
    End Function
End Module
