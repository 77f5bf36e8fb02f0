' STAND-IN for SQL Server. SQL Server can't be had here; MariaDB does the real work.
' This program listens on a loopback port and relays MySQL's wire protocol between MariaDB
' Connector/ODBC (the server's ODBC driver here) and a MariaDB server. The text of every query
' (COM_QUERY) and prepared statement (COM_STMT_PREPARE) is rewritten from T-SQL into MariaDB's
' dialect by TSql.Rewrite; everything else passes through unchanged.
' Usage: mono SqlServerStandIn.exe <listen port> <mariadb host> <mariadb port>
Module SqlServerStandIn
    Private Const COM_QUERY As Byte = &H3
    Private Const COM_STMT_PREPARE As Byte = &H16
    Private strHost As String
    Private intPorta As Integer

    Sub Main(ByVal args() As String)
        strHost = args(1)
        intPorta = CInt(args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0) & " -> " & strHost & ":" & intPorta)
        Do
            Dim cliente As TcpClient = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Sessao(cliente))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Sessao(ByVal cliente As TcpClient)
        Dim servidor As New TcpClient
        Try
            servidor.Connect(strHost, intPorta)
            cliente.NoDelay = True
            servidor.NoDelay = True
            Dim deCliente As NetworkStream = cliente.GetStream()
            Dim deServidor As NetworkStream = servidor.GetStream()
            Dim volta As New Threading.Thread(Sub() Copia(deServidor, deCliente))
            volta.IsBackground = True
            volta.Start()
            Dim cabecalho(3) As Byte
            Do While LeTudo(deCliente, cabecalho, 4)
                Dim tamanho As Integer = cabecalho(0) Or (CInt(cabecalho(1)) << 8) Or (CInt(cabecalho(2)) << 16)
                Dim pacote(tamanho - 1) As Byte
                If Not LeTudo(deCliente, pacote, tamanho) Then Exit Do
                ' A command starts a sequence (number 0); the handshake and data packets are left alone.
                If cabecalho(3) = 0 AndAlso tamanho > 1 AndAlso (pacote(0) = COM_QUERY Or pacote(0) = COM_STMT_PREPARE) Then
                    Dim sql As String = Encoding.UTF8.GetString(pacote, 1, tamanho - 1)
                    Dim novo As Byte() = Encoding.UTF8.GetBytes(TSql.Rewrite(sql))
                    Dim comando As Byte = pacote(0)
                    ReDim pacote(novo.Length)
                    pacote(0) = comando
                    novo.CopyTo(pacote, 1)
                    tamanho = pacote.Length
                    cabecalho(0) = CByte(tamanho And &HFF)
                    cabecalho(1) = CByte((tamanho >> 8) And &HFF)
                    cabecalho(2) = CByte((tamanho >> 16) And &HFF)
                End If
                Dim saida(tamanho + 3) As Byte
                cabecalho.CopyTo(saida, 0)
                Array.Copy(pacote, 0, saida, 4, tamanho)
                deServidor.Write(saida, 0, saida.Length)
            Loop
        Catch ex As Exception
        Finally
            servidor.Close()
            cliente.Close()
        End Try
    End Sub

    Private Function LeTudo(ByVal s As NetworkStream, ByVal buffer() As Byte, ByVal tamanho As Integer) As Boolean
        Dim lidos As Integer = 0
        Do While lidos < tamanho
            Dim n As Integer = s.Read(buffer, lidos, tamanho - lidos)
            If n <= 0 Then Return False
            lidos += n
        Loop
        Return True
    End Function

    Private Sub Copia(ByVal origem As NetworkStream, ByVal destino As NetworkStream)
        Dim buffer(65535) As Byte
        Try
            Do
                Dim n As Integer = origem.Read(buffer, 0, buffer.Length)
                If n <= 0 Then Exit Do
                destino.Write(buffer, 0, n)
            Loop
        Catch ex As Exception
        Finally
            destino.Close()
        End Try
    End Sub
End Module

''' <summary>
''' T-SQL into MariaDB's dialect, for the constructs the server's SQL uses. String literals are
''' kept aside while the code around them is rewritten; only SQL Server's month-first date
''' literals are changed inside them.
''' </summary>
Public Module TSql
    Private ReadOnly DataSqlServer As New Regex("^(\d{1,2})/(\d{1,2})/(\d{4})( \d{1,2}:\d{2}(:\d{2})?)?$")

    Public Function Rewrite(ByVal sql As String) As String
        Dim literais As New List(Of String)
        ' 1. literals out: '...' (a doubled quote stays inside) becomes a numbered mark
        Dim codigo As String = Regex.Replace(sql, "'(?:[^']|'')*'", Function(m As Match)
                                                                         literais.Add(Literal(m.Value))
                                                                         Return ChrW(1) & (literais.Count - 1) & ChrW(2)
                                                                     End Function)
        ' 2. the code
        codigo = Regex.Replace(codigo, "\s*\(\s*NOLOCK\s*\)", "", RegexOptions.IgnoreCase)
        codigo = Regex.Replace(codigo, "\bGETDATE\s*\(\s*\)", "NOW()", RegexOptions.IgnoreCase)
        codigo = Regex.Replace(codigo, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
        codigo = Regex.Replace(codigo, "\bDATALENGTH\s*\(", "LENGTH(", RegexOptions.IgnoreCase)
        codigo = Regex.Replace(codigo, "\[(\w+)\]", "$1")
        codigo = Regex.Replace(codigo, "(?<=[=<>\s(,])(\d+)(AND|OR)\b", "$1 $2", RegexOptions.IgnoreCase)
        Dim exec As Match = Regex.Match(codigo, "^\s*EXEC(?:UTE)?\s+(\w+)\s*(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If exec.Success Then
            codigo = "CALL " & exec.Groups(1).Value & "(" & exec.Groups(2).Value & ")"
        Else
            Dim top As Match = Regex.Match(codigo, "\bSELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then
                codigo = codigo.Remove(top.Index, top.Length).Insert(top.Index, "SELECT ")
                codigo = codigo.TrimEnd(" "c, ";"c) & " LIMIT " & top.Groups(1).Value
            End If
            codigo = AliasIgual(codigo)
        End If
        ' 3. literals back
        Return Regex.Replace(codigo, ChrW(1) & "(\d+)" & ChrW(2), Function(m As Match) literais(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>'MM/dd/yyyy HH:mm:ss' (SQL Server reads it month first) becomes 'yyyy-MM-dd HH:mm:ss'.</summary>
    Private Function Literal(ByVal texto As String) As String
        Dim m As Match = DataSqlServer.Match(texto.Substring(1, texto.Length - 2))
        If Not m.Success Then Return texto
        Return "'" & m.Groups(3).Value & "-" & m.Groups(1).Value.PadLeft(2, "0"c) & "-" & m.Groups(2).Value.PadLeft(2, "0"c) & m.Groups(4).Value & "'"
    End Function

    ''' <summary>In the outer select list, "alias = expression" becomes "expression AS alias".</summary>
    Private Function AliasIgual(ByVal codigo As String) As String
        Dim inicio As Match = Regex.Match(codigo, "^\s*SELECT\s+", RegexOptions.IgnoreCase)
        If Not inicio.Success Then Return codigo
        Dim nivel As Integer = 0, i As Integer = inicio.Length, fim As Integer = -1
        Dim itens As New List(Of String), comeco As Integer = i
        Do While i < codigo.Length
            Dim c As Char = codigo(i)
            If c = "("c Then
                nivel += 1
            ElseIf c = ")"c Then
                nivel -= 1
            ElseIf nivel = 0 AndAlso c = ","c Then
                itens.Add(codigo.Substring(comeco, i - comeco))
                comeco = i + 1
            ElseIf nivel = 0 AndAlso Regex.IsMatch(codigo.Substring(i), "^\sFROM\b", RegexOptions.IgnoreCase) Then
                fim = i
                Exit Do
            End If
            i += 1
        Loop
        If fim < 0 Then Return codigo
        itens.Add(codigo.Substring(comeco, fim - comeco))
        Dim lista As New List(Of String)
        For Each item As String In itens
            Dim m As Match = Regex.Match(item, "^(\s*)([A-Za-z_]\w*)\s*=\s*(.+?)\s*$", RegexOptions.Singleline)
            lista.Add(If(m.Success, m.Groups(1).Value & m.Groups(3).Value & " AS " & m.Groups(2).Value, item))
        Next
        Return codigo.Substring(0, inicio.Length) & String.Join(",", lista) & codigo.Substring(fim)
    End Function
End Module
