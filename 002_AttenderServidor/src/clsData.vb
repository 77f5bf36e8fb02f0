Imports System.Data.Odbc

''' <summary>
''' Data-access layer for the contact-center server. Most methods build their own OdbcConnection or
''' OdbcDataAdapter from clsParametro.StringConexao, run a short sequence of queries or stored
''' procedures, and return a scalar, a DataTable, a Collection or a delimited string. ODBC binds
''' each '?' placeholder by position, not by the name given to AddWithValue, so parameters must be
''' added in exactly the order their placeholders appear in the SQL text. Where one command is
''' reused for several readers, the connection is closed and reopened in between: closing it also
''' ends the open reader and frees the command for the next ExecuteReader.
''' </summary>
Public Class clsData

    Private Shared contServicoGrupo As Integer

    ''' <summary>
    ''' Countdown for the cached table in rsServicoGrupo used by ConsultaServicoAgente. It starts at
    ''' 0, so the very first call refreshes the cache. After each refresh it is set to 20, and every
    ''' call decrements it before testing, so the table is reloaded on calls 1, 21, 41 and so on.
    ''' </summary>
    Private Shared contServicoAgente As Integer

    ''' <summary>
    ''' Shared by all instances and threads. It holds the service-to-group rows last loaded by
    ''' ConsultaServicoAgente, in a table named ConsultaServicoGrupo. It is also the object that
    ''' method locks on, so a refresh (Clear plus Fill) never runs while another thread is
    ''' enumerating the rows.
    ''' </summary>
    Private Shared rsServicoGrupo As New DataSet

    ''' <summary>
    ''' Agent states written to Cti_Estado_Agente.CodEstado by IncluiRegistroEstadoAgente as their
    ''' implicit integer values: AgenteLogin 0, AgentePausaDesligada 1, AgentePausaEventual 2,
    ''' AgentePausaProdutiva 3, AgenteLogout 4. Reordering or inserting members changes the numbers
    ''' stored in the database.
    ''' </summary>
    Public Enum ictiEstadoAgente
        AgenteLogin
        AgentePausaDesligada
        AgentePausaEventual
        AgentePausaProdutiva
        AgenteLogout
    End Enum

    ''' <summary>
    ''' Reads NumLicenca for the fixed system and module codes in the query, and ValidaLogin uses it
    ''' as the ceiling on agent processes. Returns 0 when no row matches, which makes ValidaLogin
    ''' refuse every agent login with code 10. A NULL NumLicenca makes CInt throw to the caller.
    ''' </summary>
    Public Function ConsultaLicencaProcesso() As Integer
        Dim objParametro As New clsParametro
        Dim strSQLString As String
        Dim rsProcesso As OdbcDataReader
        Dim Conta As Integer
        Dim ConexaoODBCConta As OdbcConnection
        Dim RSODBCSQL As OdbcCommand

        strSQLString = ""
        Conta = 0
        ' The connection is created before the outer Try so the Finally can always dispose it. The
        ' reader is never closed explicitly; it ends when the connection is disposed.
        ConexaoODBCConta = New OdbcConnection(objParametro.StringConexao)
        Try
            RSODBCSQL = ConexaoODBCConta.CreateCommand

            Try
                'Carrega a leitura da informacao
                strSQLString = "SELECT NumLicenca FROM SAC_EMPRESA_MODULO WHERE CdSistema = 2 AND CdModulo = 3"
                RSODBCSQL.CommandText = strSQLString
                ConexaoODBCConta.Open()
                rsProcesso = RSODBCSQL.ExecuteReader()
                ' Only the first row is read; any further rows for these codes are ignored.
                If rsProcesso.Read Then
                    Conta = CInt(rsProcesso(0))
                End If
            Finally
                If Not RSODBCSQL Is Nothing Then CType(RSODBCSQL, IDisposable).Dispose()
            End Try
        Finally
            If Not ConexaoODBCConta Is Nothing Then CType(ConexaoODBCConta, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        Return Conta

    End Function

    ''' <summary>
    ''' Finds the service attached to a customer whose landline or mobile equals Fone and returns
    ''' its CodServico, filling NumServico and DescrServico from the same row. When no customer
    ''' matches it returns 0 and leaves both ByRef strings as the caller passed them. Callers should
    ''' therefore test the return value rather than the strings.
    ''' </summary>
    Public Function ConsultaServicoCarteira(Fone As String, ByRef NumServico As String, ByRef DescrServico As String) As Integer
        Dim objParametro As New clsParametro
        Dim strSQLString As String
        Dim rsServico As OdbcDataReader
        Dim CodServico As Integer
        Dim ConexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand

        strSQLString = ""
        CodServico = 0
        ConexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        Try
            RSODBCSQL = ConexaoODBCServ.CreateCommand

            Try
                'Carrega a leitura da informacao
                strSQLString = "SELECT CTI_SERVICO.CodServico, CTI_SERVICO.NumServico, CTI_SERVICO.DescrServico "
                strSQLString &= "FROM CTI_SERVICO INNER JOIN  SAC_CLIENTE ON CTI_SERVICO.CodServico = SAC_CLIENTE.CodServico "
                strSQLString &= "WHERE SAC_CLIENTE.FoneCli = ? OR SAC_CLIENTE.CelularCli = ?"
                RSODBCSQL.CommandText = strSQLString
                ' The same number is bound twice because the two '?' placeholders are positional:
                ' one for FoneCli and one for CelularCli. A Nothing Fone is sent as an empty
                ' string.
                RSODBCSQL.Parameters.AddWithValue("FoneCli", If(Fone, ""))
                RSODBCSQL.Parameters.AddWithValue("CelularCli", If(Fone, ""))
                ConexaoODBCServ.Open()
                rsServico = RSODBCSQL.ExecuteReader()
                ' Only the first joined row is used; when several customers share a number, the
                ' chosen service depends on the order the database returns.
                If rsServico.Read Then
                    NumServico = rsServico(1).ToString
                    DescrServico = rsServico(2).ToString
                    CodServico = CInt(rsServico(0))
                End If
            Finally
                If Not RSODBCSQL Is Nothing Then CType(RSODBCSQL, IDisposable).Dispose()
            End Try
        Finally
            If Not ConexaoODBCServ Is Nothing Then CType(ConexaoODBCServ, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        Return CodServico

    End Function

    ''' <summary>
    ''' Loads active services (Ativo = 'A') whose NumMaxLig is NULL or 0, the complement of
    ''' ConsultaDDRServico, which selects by a specific NumMaxLig. The result is a detached
    ''' DataTable. Any failure is logged through clsLog and the method returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Function ConsultaServicos() As DataTable
        Dim objParametro As New clsParametro
        Dim strSQLString As String
        Dim result As DataTable = Nothing

        Dim ConexaoODBCServ As New OdbcConnection(objParametro.StringConexao)

        Try
            Dim rsServico As New DataSet

            'Carrega a leitura da informação
            strSQLString = "SELECT CodServico, NumServico, DescrServico, RamalAtendedor, TempoMedioServico, TempoMaxFilaEspera,Distribuicao, idCarteira FROM CTI_SERVICO (NOLOCK) where Ativo = 'A' AND ISNULL(NumMaxLig, 0) = 0"
            ' When MonitoraRamais is set, the list is narrowed to services whose IpPABX equals
            ' CTI_Draravo_Ip, trimmed and written into the SQL text between quotes.
            If objParametro.MonitoraRamais Then
                strSQLString &= " AND IpPABX ='" & objParametro.CTI_Draravo_Ip.Trim() & "' "
            End If
            Dim dat As OdbcDataAdapter = New OdbcDataAdapter(strSQLString, ConexaoODBCServ)
            ' The query is allowed 5 seconds. A slower response raises an exception that ends in
            ' the Catch below, so the caller gets Nothing rather than a partial table.
            dat.SelectCommand.CommandTimeout = 5
            ' Fill opens the closed connection itself and closes it again when done. The Copy that
            ' follows gives the caller a table independent of the local DataSet.
            dat.Fill(rsServico, "CTI_SERVICO")

            'Constrói a tabela de serviços
            result = rsServico.Tables("CTI_SERVICO").Copy()

        Catch ex As Exception
            ' Errors are logged with class and method names and swallowed; result is still Nothing
            ' at this point, and that is what the caller receives.
            Dim objLog As New clsLog
            objLog.LogErro(ex, "clsData", "ConsultaServicos")
            objLog = Nothing
        Finally
            If Not ConexaoODBCServ Is Nothing Then CType(ConexaoODBCServ, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        Return result

    End Function

    ''' <summary>
    ''' Returns the trimmed extension numbers (NumRamal) of one extension group as a 1-based
    ''' Collection of strings. Rows with a blank or whitespace-only NumRamal are skipped and
    ''' duplicates are kept. An unknown group yields an empty Collection; database errors reach the
    ''' caller after the adapter is disposed.
    ''' </summary>
    Public Function ConsultaRamaisGrupo(ByVal lngCodGrupoRamal As Long) As Collection

        Dim objParametro As New clsParametro
        Dim rsServico As New DataSet
        Dim RowServico As DataRow
        Dim strSQLString As String
        Dim coll As New Collection
        strSQLString = "SELECT NumRamal FROM Cti_Ramal_Grupo a (NOLOCK) WHERE CodGrupoRamal=" & CStr(lngCodGrupoRamal)
        ' Given a connection string, the adapter creates, opens and closes its own connection
        ' during Fill.
        Dim objAdap As New OdbcDataAdapter(strSQLString, objParametro.StringConexao)
        Try
            objAdap.Fill(rsServico, "Cti_Ramal_Grupo")
            For Each RowServico In rsServico.Tables("Cti_Ramal_Grupo").Rows
                If RowServico.Item("NumRamal").ToString.Trim <> "" Then
                    coll.Add(Trim(RowServico.Item("NumRamal").ToString))
                End If
            Next
        Finally
            If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        rsServico = Nothing

        Return coll

    End Function

    ''' <summary>
    ''' Builds one semicolon-separated line describing the licensed company. The fields are: name;
    ''' street; city; state; CEP; cpfcgc; inscrEst; email; then one 'module name;licence count' pair
    ''' for each joined row. Every field, including the last, ends with ';'. The company fields come
    ''' from the first row only, since the join repeats them on every module row. With no rows the
    ''' result is an empty string.
    ''' </summary>
    Public Function ConsultaSplash() As String

        Dim objParametro As New clsParametro
        Dim rsRetorno As New DataSet
        Dim rowRetorno As DataRow
        Dim strSQLString As String
        Dim strRetorno As String = ""

        strSQLString = "SELECT a.Nomecli, a.TipLog, a.NomeLog, a.NumLog, a.Cidade, a.Estado, a.CEP, a.cpfcgc, a.inscrEst, a.EmailCli, "
        strSQLString &= "b.cdsistema, b.cdmodulo, b.numlicenca, c.nomemodulo from sac_empresa as A JOIN sac_empresa_modulo as B"
        strSQLString &= " ON a.cdempresa = b.cdempresa"
        strSQLString &= " JOIN sac_modulo as c ON b.cdmodulo = c.cdmodulo and b.cdsistema = c.cdsistema"

        Dim objAdap As New OdbcDataAdapter(strSQLString, objParametro.StringConexao)
        Try
            objAdap.Fill(rsRetorno, "ConsultaSplash")
            If rsRetorno.Tables("ConsultaSplash").Rows.Count > 0 Then
                rowRetorno = rsRetorno.Tables("ConsultaSplash").Rows(0)
                strRetorno = rowRetorno.Item("Nomecli").ToString & ";"
                ' The street part joins three columns: TipLog and NomeLog separated by a space,
                ' then ', ' and NumLog.
                strRetorno = strRetorno & rowRetorno.Item("TipLog").ToString & " " & rowRetorno.Item("NomeLog").ToString & ", " & rowRetorno.Item("NumLog").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("Cidade").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("Estado").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("CEP").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("cpfcgc").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("inscrEst").ToString & ";"
                strRetorno = strRetorno & rowRetorno.Item("EmailCli").ToString & ";"
                ' The loop starts again at row 0, so the first row contributes both the company
                ' block and its own module pair. For example, two modules append 'ModA;5;ModB;2;'
                ' after the email field.
                For Each rowRetorno In rsRetorno.Tables("ConsultaSplash").Rows
                    strRetorno = strRetorno & rowRetorno.Item("nomemodulo").ToString & ";"
                    strRetorno = strRetorno & rowRetorno.Item("numlicenca").ToString & ";"
                Next
            End If
        Finally
            If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        rsRetorno = Nothing
        Return strRetorno

    End Function

    ''' <summary>
    ''' Returns active services whose NumMaxLig equals DDR and whose RamalAtendedor equals the
    ''' trimmed extension, as a detached DataTable that is empty when nothing matches. Errors are
    ''' not caught here: the adapter and connection are disposed and the exception reaches the
    ''' caller.
    ''' </summary>
    Public Function ConsultaDDRServico(ByVal RamalAtendedor As String, ByVal DDR As Integer) As DataTable

        Dim objParametro As New clsParametro
        Dim rsServico As New DataSet
        Dim strSQLString As String
        Dim result As DataTable = Nothing

        'Carrega a leitura da informação
        strSQLString = "SELECT CodServico, NumServico, DescrServico, RamalAtendedor, TempoMedioServico, TempoMaxFilaEspera FROM CTI_SERVICO (NOLOCK) where Ativo = 'A' AND "
        ' DDR is an Integer and is written into the SQL as digits; the extension goes through the
        ' positional '?' placeholder.
        strSQLString &= " NumMaxLig = " & CStr(DDR) & " AND RamalAtendedor =?"
        Dim ConexaoODBCServ As OdbcConnection
        ConexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        Dim objAdap As OdbcDataAdapter
        Try
            objAdap = New OdbcDataAdapter(strSQLString, ConexaoODBCServ)
            Try
                objAdap.SelectCommand.Parameters.AddWithValue("RamalAtendedor", RamalAtendedor.Trim())
                objAdap.Fill(rsServico, "CTI_SERVICO")
            Finally
                If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
            End Try
        Finally
            If Not ConexaoODBCServ Is Nothing Then CType(ConexaoODBCServ, IDisposable).Dispose()
        End Try

        'Constrói a tabela de serviços
        result = rsServico.Tables("CTI_SERVICO").Copy()

        objParametro = Nothing
        Return result

    End Function

    ''' <summary>
    ''' Returns the Licenca text of the first SAC_LICENCA row with the fixed system and module codes
    ''' in the query, or an empty string when there is none.
    ''' </summary>
    Public Function ConsultaLicUpgrade() As String

        Dim objParametro As New clsParametro
        Dim rsRetorno As New DataSet
        Dim rwRetorno As DataRow
        Dim strSQLString As String
        Dim strRetorno As String = ""

        strSQLString = "SELECT Licenca FROM SAC_LICENCA WHERE CdSistema = 0 AND CdModulo = 0 "
        Dim objAdap As New OdbcDataAdapter(strSQLString, objParametro.StringConexao)
        Try
            objAdap.Fill(rsRetorno, "ConsultaLicUpgrade")
            If rsRetorno.Tables("ConsultaLicUpgrade").Rows.Count > 0 Then
                rwRetorno = rsRetorno.Tables("ConsultaLicUpgrade").Rows(0)
                strRetorno = rwRetorno.Item("Licenca").ToString
            End If
        Finally
            If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
        End Try
        objParametro = Nothing
        rsRetorno = Nothing
        Return strRetorno

    End Function

    ''' <summary>
    ''' Returns the CodServico values of routing rows (CodRotina = 2) whose ValorRoteamento equals
    ''' lngAgente. Most calls read the shared cached table instead of the database. Because the
    ''' cache is refreshed only every 20 calls, up to 19 calls after a refresh still see the old
    ''' rows. Any exception is logged and the function then returns Nothing, so callers must allow
    ''' for a missing Collection as well as an empty one.
    ''' </summary>
    Public Function ConsultaServicoAgente(ByVal lngAgente As Long) As Collection
        Try
            Dim objParametro As New clsParametro
            Dim objAdap As OdbcDataAdapter
            Dim rowRetorno As DataRow
            Dim strSQLString As String
            Dim coll As New Collection

            ' The whole refresh-and-scan runs under the lock on the shared DataSet. One thread
            ' therefore cannot clear the table while another enumerates it, and the counter is
            ' decremented under the same lock.
            SyncLock rsServicoGrupo
            ' Decrement first, then test: when the counter stands at 1, this call brings it to 0
            ' and triggers the reload.
            contServicoAgente -= 1

            If contServicoAgente < 1 Then

                contServicoAgente = 20
                ' Rows are removed before Fill; without this, each refresh would append another
                ' copy of every mapping to the cached table and the loop below would return
                ' duplicates.
                rsServicoGrupo.Clear()
                strSQLString = "SELECT CTI_SERVICO.CodServico AS SERVICO, CTI_FLUXO_ROTINA.ValorRoteamento as GRUPO FROM  CTI_FLUXO_ROTINA INNER JOIN "
                strSQLString &= "CTI_SERVICO ON CTI_FLUXO_ROTINA.CodFluxo = CTI_SERVICO.CodFluxo "
                strSQLString &= "WHERE CTI_FLUXO_ROTINA.CodRotina = 2"
                ' The adapter opens and closes its own connection inside Fill. On first use, Fill
                ' also creates the ConsultaServicoGrupo table that the loop reads.
                objAdap = New OdbcDataAdapter(strSQLString, objParametro.StringConexao)
                objAdap.Fill(rsServicoGrupo, "ConsultaServicoGrupo")

            End If

            For Each rowRetorno In rsServicoGrupo.Tables("ConsultaServicoGrupo").Rows

                ' Val reads the leading number from the text, so ' 12 ' and '12abc' both give 12
                ' and non-numeric text gives 0. The comparison with the agent code is therefore
                ' numeric.
                If Val(rowRetorno.Item("GRUPO").ToString.Trim) = lngAgente Then

                    ' Val returns a Double, so the Collection holds Double values such as 15.0,
                    ' not Integers or strings.
                    coll.Add(Val(rowRetorno.Item("SERVICO").ToString))

                End If

            Next
            End SyncLock

            Return coll

        Catch ex As Exception
            ' After logging, execution falls off the end of the function, which then returns
            ' Nothing for this reference type.
            Dim objLog As New clsLog
            objLog.LogErro(ex, "clsData", "ConsultaServicoAgente")
        End Try


    End Function


    ''' <summary>
    ''' Performs the same service-to-group lookup as ConsultaServicoAgente, but for routing rows
    ''' with CodRotina = 1 matched against an extension group code. It reads from the database on
    ''' every call and never touches the shared cache. Returns a 1-based Collection of Double
    ''' service codes, empty when nothing matches; errors propagate after the DataSet and adapter
    ''' are disposed.
    ''' </summary>
    Public Function ConsultaServicoGrupo(ByVal lngCodGrupoRamal As Long) As Collection

        Dim rowRetorno As DataRow
        Dim strSQLString As String
        Dim coll As New Collection

        Dim objParametro As New clsParametro

        strSQLString = "SELECT     CTI_SERVICO.CodServico AS SERVICO, CTI_FLUXO_ROTINA.ValorRoteamento as GRUPO FROM  CTI_FLUXO_ROTINA INNER JOIN "
        strSQLString &= "CTI_SERVICO ON CTI_FLUXO_ROTINA.CodFluxo = CTI_SERVICO.CodFluxo "
        strSQLString &= "WHERE CTI_FLUXO_ROTINA.CodRotina = 1"

        Dim objAdap As New OdbcDataAdapter(strSQLString, objParametro.StringConexao)

        Try

            ' This local DataSet has the same name as the shared field and hides it inside this
            ' method. It is a new instance per call and is disposed in the Finally below.
            Dim rsServicoGrupo As New DataSet
            Try
                objAdap.Fill(rsServicoGrupo, "ConsultaServicoGrupo")

                For Each rowRetorno In rsServicoGrupo.Tables("ConsultaServicoGrupo").Rows

                    ' As in ConsultaServicoAgente, Val makes the match numeric, so padded or
                    ' suffixed text still equals the group code.
                    If Val(rowRetorno.Item("GRUPO").ToString.Trim) = lngCodGrupoRamal Then

                        coll.Add(Val(rowRetorno.Item("SERVICO").ToString))

                    End If

                Next
            Finally
                If Not rsServicoGrupo Is Nothing Then CType(rsServicoGrupo, IDisposable).Dispose()
            End Try

        Finally
            If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
        End Try

        objParametro = Nothing

        Return coll

    End Function

    ''' <summary>
    ''' Returns the Cti_Fluxo_Rotina steps of the flow attached to a service, ordered by
    ''' NumSequencia. Two extra columns, SequenciaVerd and SequenciaFalso, translate the step ids in
    ''' FuncaoVerd and FuncaoFalso into those steps' NumSequencia values, and are NULL when the
    ''' referenced id has no row. The argument is compared against CTI_SERVICO.CodServico.
    ''' </summary>
    Public Function ConsultaFluxoServico(ByVal strNumServico As String) As DataTable

        Dim objParametro As New clsParametro
        Dim strSQLString As String
        Dim result As DataTable

        'Carrega a leitura da informacao
        strSQLString = "SELECT b.*, SequenciaVerd = (Select c.NumSequencia from CTI_Fluxo_Rotina c (NOLOCK) "
        strSQLString &= "                Where c.IdFluxoRotina = b.FuncaoVerd), SequenciaFalso = (Select d.NumSequencia from CTI_Fluxo_Rotina d (NOLOCK) "
        strSQLString &= "                Where d.IdFluxoRotina = b.FuncaoFalso) FROM Cti_Servico a (NOLOCK), Cti_Fluxo_Rotina b (NOLOCK) "
        strSQLString &= "WHERE a.CodFluxo = b.CodFluxo AND a.CodServico=? ORDER BY b.NumSequencia"

        Dim ConexaoODBCServ As New OdbcConnection(objParametro.StringConexao)

        Try

            Dim objAdap As New OdbcDataAdapter(strSQLString, ConexaoODBCServ)
            Try
                objAdap.SelectCommand.Parameters.AddWithValue("CodServico", If(strNumServico, ""))
                Dim rsServico As New DataSet()
                Try
                    objAdap.Fill(rsServico, "FluxoServico")

                    ' Copy detaches the rows from rsServico, which is disposed in the Finally just
                    ' below, so the returned table stays usable.
                    result = rsServico.Tables("FluxoServico").Copy()
                Finally
                    If Not rsServico Is Nothing Then CType(rsServico, IDisposable).Dispose()
                End Try
            Finally
                If Not objAdap Is Nothing Then CType(objAdap, IDisposable).Dispose()
            End Try

        Finally
            If Not ConexaoODBCServ Is Nothing Then CType(ConexaoODBCServ, IDisposable).Dispose()
        End Try

        objParametro = Nothing

        Return result

    End Function

    ''' <summary>
    ''' Checks a login and returns a status code. 10: the licence limit for agent processes is
    ''' reached. 7: the Apelido is already logged in. 8: another process holds the extension. 2:
    ''' unknown Apelido or wrong password. 6: the stored password is blank. 3: no active group with
    ''' that description for the agent. 4: agent or agent-group link inactive. 5: outside hours with
    ''' no eventual authorization. 1: success.
    ''' </summary>
    Public Function ValidaLogin(ByVal strApelido As String, ByVal strSenha As String, ByVal strGrupo As String, ByVal strRamal As String, ByVal strTipoProcesso As String, ByRef lngCodAgente As Long, ByRef lngCodGrupo As Long, ByRef bolIdGravaAut As Boolean, ByRef strMatricula As String) As Integer

        Dim objParametro As clsParametro = New clsParametro()
        Dim objLog As clsLog = New clsLog()
        Dim conexaoODBC As OdbcConnection = New OdbcConnection(objParametro.StringConexao)
        Dim RSODBCSQL As OdbcCommand = conexaoODBC.CreateCommand()
        Dim strSQLString As String
        Dim rsLogin As OdbcDataReader
        Dim objProcesso As clsProcesso
        Dim i, conta As Integer

        'Valida quantidade de processo por agente de acordo com a licença
        'Apenas para Agentes
        If CDbl(strTipoProcesso) > 1 Then
            ' The licence check applies only when strTipoProcesso converts to a number above 1; a
            ' non-numeric value makes CDbl throw. Locking on the class type serializes this count
            ' between concurrent logins in the process, and the lock is released on the early
            ' Return too.
            SyncLock GetType(clsData)
                Dim cont As Integer = 0
                ' Counts the entries of type ProcessoAgente in colProcesso, which is indexed from
                ' 1.
                For i = 1 To colProcesso.Count
                    objProcesso = colProcesso.Item(i)
                    If objProcesso.TipoProcesso = clsProcesso.ictiTipoProcesso.ProcessoAgente Then
                        cont = cont + 1
                    End If
                Next i

                ' Example: with NumLicenca 5 and five agent processes already registered, 5 <= 5
                ' holds and the login is refused with 10; with four registered it goes on.
                If ConsultaLicencaProcesso() <= cont Then
                    Return 10
                End If
            End SyncLock
        End If


        'Verifica se não existe outro login com esse ID de AGENTE
        For i = 1 To colProcesso.Count
            ' Nothing entries in colProcesso are skipped. The duplicate checks below run for every
            ' process type before the database is queried.
            If Not IsNothing(colProcesso.Item(i)) Then
                ' The Apelido comparison ignores letter case, so an existing 'AGENT1' blocks a new
                ' login as 'agent1'.
                If UCase(colProcesso.Item(i).Apelido) = UCase(strApelido) Then
                    Return 7
                End If

                ' An extension clash is reported only for logins of type '2', and only when the
                ' existing process's extension is numerically nonzero. Val maps '' and '0' to 0,
                ' so processes without an extension never block anyone. The stored NroRamalLogico
                ' is compared untrimmed against the trimmed strRamal.
                If colProcesso.Item(i).NroRamalLogico = Trim(strRamal) And strTipoProcesso = "2" And Val(colProcesso.Item(i).NroRamalLogico) <> 0 Then
                    Return 8
                End If

            End If
        Next i

        ' From here one command object is reused. The connection is closed and reopened between
        ' queries because that also ends the previous data reader, which would otherwise block the
        ' next ExecuteReader on the same connection.
        conexaoODBC.Open()

        strSQLString = "SELECT CodAgente,Senha,Matricula FROM Cti_Agentes (NOLOCK) WHERE Apelido=?"
        RSODBCSQL.CommandText = strSQLString
        ' Apelido is bound through the single '?'; a Nothing value is sent as an empty string.
        RSODBCSQL.Parameters.AddWithValue("Apelido", If(strApelido, ""))
        rsLogin = RSODBCSQL.ExecuteReader()
        'encontra algum agente
        If Not rsLogin.Read Then
            rsLogin.Close()
            conexaoODBC.Close()
            ' An unknown Apelido and a wrong password (checked below) both return 2, so the caller
            ' cannot tell them apart.
            Return 2
        End If

        'Verifica senha cadastrada é nula
        If IsDBNull(rsLogin("Senha").ToString) Then
            rsLogin.Close()
            conexaoODBC.Close()
            Return 6
        End If

        'Verifica senha cadastrada é nula
        If Trim(rsLogin("Senha").ToString) = "" Then
            ' A stored password that is empty or only spaces returns 6 before any comparison with
            ' the typed one.
            rsLogin.Close()
            conexaoODBC.Close()
            Return 6
        End If

        'Confere senha informada com senha cadastrada
        If Trim(rsLogin("Senha").ToString) <> txtCriptografa(strSenha, 1) Then
            ' Reached when the trimmed stored password differs from the value
            ' txtCriptografa(strSenha, 1) produces from the typed password.
            rsLogin.Close()
            conexaoODBC.Close()
            Return 2
        End If

        ' CodAgente and Matricula come from the first matching Cti_Agentes row and are returned to
        ' the caller even if a later check fails.
        lngCodAgente = CLng(rsLogin.Item("CodAgente").ToString)

        strMatricula = Trim(rsLogin.Item("Matricula").ToString)

        ' Only logins with strTipoProcesso exactly '2' go through the group, activity and schedule
        ' checks. Any other type succeeds right after the password check, with lngCodGrupo and
        ' bolIdGravaAut untouched.
        If strTipoProcesso = "2" Then

            'Verifica se Grupo cadastrado é válido
            strSQLString = "SELECT b.CodGrupo FROM Cti_Grupo_Agente a (NOLOCK), Cti_Grupo b (NOLOCK) WHERE a.CodGrupo=b.CodGrupo AND a.CodAgente=" & lngCodAgente & " AND b.DescrGrupo=? AND b.Ativo='A'"
            ' The agent must belong, through Cti_Grupo_Agente, to an active Cti_Grupo whose
            ' DescrGrupo equals strGrupo; otherwise the result is 3. The parameter list is cleared
            ' first because the Apelido parameter is still attached to the command.
            RSODBCSQL.CommandText = strSQLString
            RSODBCSQL.Parameters.Clear()
            RSODBCSQL.Parameters.AddWithValue("DescrGrupo", If(strGrupo, ""))
            conexaoODBC.Close()
            conexaoODBC.Open()
            rsLogin = RSODBCSQL.ExecuteReader()
            If Not rsLogin.Read Then
                rsLogin.Close()
                conexaoODBC.Close()
                Return 3
            End If
            ' lngCodGrupo is set here, reaches the caller, and is written literally into the
            ' remaining queries.
            lngCodGrupo = CLng(rsLogin.Item("CodGrupo").ToString)

            ' The agent record itself must be active (Ativo = 'A'); otherwise the result is 4.
            strSQLString = "SELECT TOP 1 'a' FROM Cti_Agentes a (NOLOCK) WHERE a.CodAgente=" & lngCodAgente & " AND a.Ativo='A'"
            RSODBCSQL.CommandText = strSQLString
            RSODBCSQL.Parameters.Clear()
            conexaoODBC.Close()
            conexaoODBC.Open()
            rsLogin = RSODBCSQL.ExecuteReader()
            If Not rsLogin.Read Then
                rsLogin.Close()
                conexaoODBC.Close()
                Return 4
            End If

            'Verifica se Grupo cadastrado está ativo
            strSQLString = "SELECT TOP 1 'a', IdGravaAut FROM Cti_Grupo_Agente a (NOLOCK) WHERE a.CodAgente=" & lngCodAgente & " AND a.CodGrupo=" & lngCodGrupo & " AND a.Ativo='A'"
            ' The agent's link to this group must also be active, otherwise 4 again; the same row
            ' supplies IdGravaAut.
            RSODBCSQL.CommandText = strSQLString
            conexaoODBC.Close()
            conexaoODBC.Open()
            rsLogin = RSODBCSQL.ExecuteReader()
            If Not rsLogin.Read Then
                rsLogin.Close()
                conexaoODBC.Close()
                Return 4
            End If
            ' bolIdGravaAut is True only when IdGravaAut is numerically 1. A NULL column gives an
            ' empty string, on which CDbl throws.
            bolIdGravaAut = IIf(CDbl(rsLogin("IdGravaAut").ToString) = 1, True, False)

            'Verifica se logon acontece dentro do horário de expediente do grupo ao qual o operador está cadastrado
            strSQLString = "SELECT TOP 1 'a' FROM Cti_Grupo_Horario a (NOLOCK) "
            ' Weekday with Sunday as first day gives 1 for Sunday through 7 for Saturday, and the
            ' current time is written as 'HH:mm'. Example: a Tuesday at 14:05 looks for a
            ' CodSemana 3 row whose HoraIni..HoraFim range contains '14:05'.
            strSQLString = strSQLString & "WHERE a.CodGrupo=" & lngCodGrupo & " AND a.CodSemana=" & CStr(Weekday(Now, FirstDayOfWeek.Sunday)) & " AND '" & String.Format("{0:HH:mm}", Now) & "' BETWEEN a.HoraIni AND a.HoraFim"
            RSODBCSQL.CommandText = strSQLString
            conexaoODBC.Close()
            conexaoODBC.Open()
            rsLogin = RSODBCSQL.ExecuteReader()
            If Not rsLogin.Read Then
                'Verifica se logon acontece dentro do horário de autorização de atendimento eventual
                strSQLString = "SELECT TOP 1 'a' FROM Cti_Autoriz_Atend_Eventual a (NOLOCK) "
                strSQLString = strSQLString & "WHERE a.CodGrupo=" & lngCodGrupo & " AND a.CodAgente=" & lngCodAgente & " AND '" & String.Format("{0:MM/dd/yyy HH:mm:ss}", Now) & "' BETWEEN a.HoraIni AND a.HoraFim"
                ' Outside the regular schedule, the login can still pass if
                ' Cti_Autoriz_Atend_Eventual holds a window for this agent and group containing
                ' the current date and time; otherwise the result is 5.
                RSODBCSQL.CommandText = strSQLString
                conexaoODBC.Close()
                conexaoODBC.Open()
                rsLogin = RSODBCSQL.ExecuteReader()
                If Not rsLogin.Read Then
                    rsLogin.Close()
                    conexaoODBC.Close()
                    Return 5
                End If
            End If

        End If

        ' Closes whichever reader is still open from the last check before reporting success.
        rsLogin.Close()
        conexaoODBC.Close()

        Return 1

    End Function

    ''' <summary>
    ''' Returns the receptive-call access type for an agent in a group: 0 when no permission
    ''' applies, otherwise the CodTipoAcesso of the Cti_Permissao_Receptivo record reached through
    ''' the IdAcesso of the CodPermissao 2 assignment. An assignment for the specific agent takes
    ''' precedence over the group-wide one stored with CodAgente 0.
    ''' </summary>
    Public Function ConsultaPermissaoReceptivo(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long) As Integer

        Dim objParametro As New clsParametro
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsPermissao As OdbcDataReader
        Dim strSQLString As String
        Dim tipoAcesso As Integer
        Dim lngCodAcesso As Long

        tipoAcesso = 0

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        Try
            RSODBCSQL = conexaoODBCServ.CreateCommand
            conexaoODBCServ.Open()

            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=2 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
            RSODBCSQL.CommandText = strSQLString
            rsPermissao = RSODBCSQL.ExecuteReader()
            If Not rsPermissao.Read Then
                'Nao existe permissao para o agente, verifica para o grupo (agente = 0)
                conexaoODBCServ.Close()
                conexaoODBCServ.Open()
                ' Fallback: the group-wide assignment, stored with CodAgente = 0, applies when the
                ' agent has no row of its own.
                strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=2 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
                RSODBCSQL.CommandText = strSQLString
                rsPermissao = RSODBCSQL.ExecuteReader()
                If Not rsPermissao.Read Then
                    'Nem para o grupo existe permissao
                    conexaoODBCServ.Close()
                    Return tipoAcesso
                End If
            End If

            ' IdAcesso links the assignment row to its Cti_Permissao_Receptivo record.
            lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

            conexaoODBCServ.Close()
            conexaoODBCServ.Open()

            strSQLString = "SELECT * FROM Cti_Permissao_Receptivo (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
            RSODBCSQL.CommandText = strSQLString
            rsPermissao = RSODBCSQL.ExecuteReader()
            ' When there is no Cti_Permissao_Receptivo record, the result stays 0.
            If rsPermissao.Read Then

                ' CodTipoAcesso 3 on the resolved record defers to the group-wide assignment: its
                ' IdAcesso is looked up again and that record's CodTipoAcesso is returned, or 0 if
                ' either row is missing. For example, an agent row leading to type 3 and a group
                ' row leading to type 1 yields 1.
                If CDbl(rsPermissao("CodTipoAcesso").ToString) = 3 Then
                    'Permissão de receber chamadas apenas de grupo especifico
                    strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=2 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
                    conexaoODBCServ.Close()
                    conexaoODBCServ.Open()
                    RSODBCSQL.CommandText = strSQLString
                    rsPermissao = RSODBCSQL.ExecuteReader()
                    If Not rsPermissao.Read Then
                        'Nem para o grupo existe permissao
                        conexaoODBCServ.Close()
                        Return 0
                    End If
                    lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

                    strSQLString = "SELECT * FROM Cti_Permissao_Receptivo (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
                    conexaoODBCServ.Close()
                    conexaoODBCServ.Open()
                    RSODBCSQL.CommandText = strSQLString
                    rsPermissao = RSODBCSQL.ExecuteReader()
                    If Not rsPermissao.Read Then
                        conexaoODBCServ.Close()
                        Return 0
                    End If

                End If
                ' rsPermissao now holds either the first receptive record or, after the type-3
                ' branch, the group-wide one.
                tipoAcesso = CInt(rsPermissao("CodTipoAcesso").ToString)
            End If
            conexaoODBCServ.Close()

        Finally
            If Not conexaoODBCServ Is Nothing Then CType(conexaoODBCServ, IDisposable).Dispose()
        End Try
        objParametro = Nothing

        Return tipoAcesso

    End Function

    ''' <summary>
    ''' Tells whether the agent may place outgoing calls of any kind. It resolves the CodPermissao 1
    ''' assignment (agent first, then the group-wide row with CodAgente 0) and reads its
    ''' Cti_Permissao_Ativo record. Returns True when manual dialing is allowed together with local,
    ''' long-distance or international calls, or when automatic dialing, auto-dial or scheduling is
    ''' enabled. Returns False when no assignment or record exists.
    ''' </summary>
    Public Function ConsultaPermissaoAtivoGeral(ByVal lngCodGrupo As Long, ByVal lngCodAgente As Long) As Boolean

        Dim objLog As clsLog = New clsLog

        Dim objParametro As New clsParametro
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsPermissao As OdbcDataReader
        Dim strSQLString As String
        Dim lngCodAcesso As Long
        Dim bolRetorno As Boolean = False

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        conexaoODBCServ.Open()

        strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=1 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
        RSODBCSQL.CommandText = strSQLString
        rsPermissao = RSODBCSQL.ExecuteReader()
        If Not rsPermissao.Read Then
            conexaoODBCServ.Close()
            conexaoODBCServ.Open()
            'Nao existe permissao para o agente, verifica para o grupo (agente = 0)
            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=1 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
            RSODBCSQL.CommandText = strSQLString
            rsPermissao = RSODBCSQL.ExecuteReader()
            If Not rsPermissao.Read Then
                'Nem para o grupo existe permissao
                conexaoODBCServ.Close()
                Return False
            End If
        End If

        lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

        conexaoODBCServ.Close()
        conexaoODBCServ.Open()

        strSQLString = "SELECT * FROM Cti_Permissao_Ativo (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
        RSODBCSQL.CommandText = strSQLString
        rsPermissao = RSODBCSQL.ExecuteReader()
        ' Without a Cti_Permissao_Ativo record, the result stays False.
        If rsPermissao.Read Then
            'Procura alguma permissao positiva no cadastro
            If rsPermissao("DiscManual").ToString = "1" And (rsPermissao("DiscLocal").ToString = "1" Or rsPermissao("DiscInterurb").ToString = "1" Or rsPermissao("DiscInternac").ToString = "1") Then
                bolRetorno = True
            ElseIf rsPermissao("DiscAutomat").ToString = "1" Then
                bolRetorno = True
            ElseIf rsPermissao("AutoDial").ToString = "1" Then
                bolRetorno = True
            ElseIf rsPermissao("Agendamento").ToString = "1" Then
                bolRetorno = True
            End If
        End If

        conexaoODBCServ.Close()

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Returns the company's local area code from the first Sac_Empresa row as two digits. Returns
    ''' '00' when there is no row, the value is NULL, or it is above 99. ConsultaPermissaoAtivo
    ''' splices the result into dialing strings, so it must stay exactly two characters.
    ''' </summary>
    Public Function ConsultaDDDLocal() As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsParametro As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String = ""

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        conexaoODBCServ.Open()

        strSQLString = "SELECT DDDLocal FROM Sac_Empresa (NOLOCK)"
        RSODBCSQL.CommandText = strSQLString
        rsParametro = RSODBCSQL.ExecuteReader()
        If Not rsParametro.Read Then
            strRetorno = "00"
        Else
            If IsDBNull(rsParametro.Item("dddLocal")) Then
                strRetorno = "00"
            Else
                ' Example: 11 gives '11' and 5 gives '05' through the D2 format, while 120 gives
                ' '00'.
                If rsParametro("dddLocal") > 99 Then
                    strRetorno = "00"
                Else
                    strRetorno = String.Format("{0:D2}", rsParametro("dddLocal"))
                End If
            End If
        End If

        conexaoODBCServ.Close()

        Return strRetorno

    End Function

    ''' <summary>
    ''' Returns the CodOperadora of the first carrier flagged IdOperadPadrao = 1 as two digits (7
    ''' becomes '07'). Returns an empty string when there is no such row, the code is NULL, or it
    ''' exceeds 99.
    ''' </summary>
    Public Function ConsultaOperadoraPadrao() As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsParametro As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String = ""

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        conexaoODBCServ.Open()

        strSQLString = "SELECT CodOperadora FROM Cti_Operadora (NOLOCK) WHERE IdOperadPadrao=1"
        RSODBCSQL.CommandText = strSQLString
        rsParametro = RSODBCSQL.ExecuteReader()
        If Not rsParametro.Read Then
            strRetorno = ""
        Else
            If IsDBNull(rsParametro.Item("CodOperadora")) Then
                strRetorno = ""
            Else
                If rsParametro("CodOperadora") > 99 Then
                    strRetorno = ""
                Else
                    strRetorno = String.Format("{0:D2}", rsParametro("CodOperadora"))
                End If
            End If
        End If

        conexaoODBCServ.Close()

        Return strRetorno

    End Function

    ''' <summary>
    ''' Returns the trimmed PathGravAudio of the first SAC_Empresa row, or an empty string when
    ''' there is no row or the column is NULL.
    ''' </summary>
    Public Function ConsultaCaminhoGravacaoAudio() As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsParametro As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String
        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        strSQLString = "SELECT PathGravAudio FROM SAC_Empresa (NOLOCK)"
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsParametro = RSODBCSQL.ExecuteReader()
        If Not rsParametro.Read Then
            strRetorno = ""
        Else
            If IsDBNull(rsParametro("PathGravAudio")) Then
                strRetorno = ""
            Else
                strRetorno = Trim(rsParametro.Item("PathGravAudio"))
            End If
        End If
        conexaoODBCServ.Close()
        Return strRetorno
    End Function

    ''' <summary>
    ''' Lists the productive-pause reasons the agent may choose as 'code;description' pairs joined
    ''' with ';', with no trailing separator, e.g. '4;Meeting;7;Training'. The CodPermissao 3
    ''' assignment for the agent, or else the group-wide one with CodAgente 0, gives the IdAcesso
    ''' whose Cti_Permissao_Pausa_Produtiva rows select the reasons. Returns '' when neither
    ''' assignment exists or no reason is linked.
    ''' </summary>
    Public Function ConsultaMotivoPausaProdutiva(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long) As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsConsultaMotivoPausaProdutiva As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String = ""
        Dim strSQLValues As String = ""
        Dim lngCodAcesso As Long

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        conexaoODBCServ.Open()
        strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=3 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
        RSODBCSQL.CommandText = strSQLString
        rsConsultaMotivoPausaProdutiva = RSODBCSQL.ExecuteReader()

        If Not rsConsultaMotivoPausaProdutiva.Read Then
            ' Here the reader is closed explicitly instead of reopening the connection, so the
            ' same open connection can run the group-wide query.
            rsConsultaMotivoPausaProdutiva.Close()
            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=3 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
            RSODBCSQL.CommandText = strSQLString
            rsConsultaMotivoPausaProdutiva = RSODBCSQL.ExecuteReader()
            If Not rsConsultaMotivoPausaProdutiva.Read Then
                conexaoODBCServ.Close()
                Return ""
            End If
        End If

        lngCodAcesso = CLng(rsConsultaMotivoPausaProdutiva.Item("IdAcesso"))

        rsConsultaMotivoPausaProdutiva.Close()

        strSQLString = "SELECT a.* FROM Cti_Motivo_Pausa_Produtiva a (NOLOCK), Cti_Permissao_Pausa_Produtiva b (NOLOCK) "
        strSQLString = strSQLString & "WHERE a.CodMotivoPausa=b.CodMotivoPausa AND b.IdAcesso=" & CStr(lngCodAcesso)
        RSODBCSQL.CommandText = strSQLString
        rsConsultaMotivoPausaProdutiva = RSODBCSQL.ExecuteReader()
        While rsConsultaMotivoPausaProdutiva.Read()
            ' Val followed by CStr normalizes the code, so '007' becomes '7'; the description is
            ' trimmed.
            strRetorno = strRetorno & CStr(Val(rsConsultaMotivoPausaProdutiva("CodMotivoPausa"))) & ";" & Trim(rsConsultaMotivoPausaProdutiva("DescrMotivoPausa")) & ";"
        End While

        If strRetorno <> "" Then
            ' Drops the final ';' so the string ends with a description.
            strRetorno = Left(strRetorno, Len(strRetorno) - 1)
        End If

        ' Assigning to the function name sets the return value. Because no Return exits here, the
        ' connection is still closed afterwards.
        ConsultaMotivoPausaProdutiva = strRetorno
        conexaoODBCServ.Close()

    End Function

    ''' <summary>
    ''' Returns every row of Cti_Motivo_Gravacao_Audio as 'code;description' pairs, in the same
    ''' format as ConsultaMotivoPausaProdutiva: codes normalized by Val and no trailing ';'. Returns
    ''' an empty string when the table is empty.
    ''' </summary>
    Public Function ConsultaMotivoGravacaoAudio() As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsConsultaMotivoGravacaoAudio As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String = ""
        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        strSQLString = "SELECT * FROM Cti_Motivo_Gravacao_Audio (NOLOCK)"
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsConsultaMotivoGravacaoAudio = RSODBCSQL.ExecuteReader()
        While rsConsultaMotivoGravacaoAudio.Read()
            strRetorno = strRetorno & CStr(Val(rsConsultaMotivoGravacaoAudio("CodMotivoGrav"))) & ";" & Trim(rsConsultaMotivoGravacaoAudio("DescrMotivo")) & ";"
        End While
        If strRetorno <> "" Then
            strRetorno = Left(strRetorno, Len(strRetorno) - 1)
        End If
        ConsultaMotivoGravacaoAudio = strRetorno
        conexaoODBCServ.Close()
    End Function


    ''' <summary>
    ''' Decides whether the agent may dial strTelefone. The CodPermissao 1 assignment (agent, then
    ''' group-wide) gives the IdAcesso of a Cti_Permissao_Ativo record. Dialing types 2, 3 and 4 are
    ''' answered from single flags; manual dialing (1) and other values go on to the internal,
    ''' specific-prefix, international, long-distance and local rules. The positions read assume a
    ''' leading '0', two carrier digits, two area-code digits, then the subscriber number.
    ''' </summary>
    Public Function ConsultaPermissaoAtivo(ByRef bolInterna As Boolean, ByRef strTelefone As String, ByRef intTipoDiscagem As Integer, ByRef lngCodGrupo As Long, ByRef lngCodAgente As Long) As Boolean

        Dim objParametro As New clsParametro
        Dim RSODBCSQL As OdbcCommand
        Dim rsPermissao As OdbcDataReader
        Dim conexaoODBCServ As OdbcConnection
        Dim strSQLString As String
        Dim strAux As String
        Dim bolRetorno As Boolean
        Dim bolOperadora As Boolean
        Dim lngCodAcesso As Long

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=1 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsPermissao = RSODBCSQL.ExecuteReader()
        If Not rsPermissao.Read Then
            conexaoODBCServ.Close()
            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=1 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
            RSODBCSQL.CommandText = strSQLString
            conexaoODBCServ.Open()
            rsPermissao = RSODBCSQL.ExecuteReader()
            If Not rsPermissao.Read Then
                conexaoODBCServ.Close()
                Return False
            End If
        End If

        ' IdAcesso of whichever assignment row was found, agent-specific or group-wide.
        lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

        conexaoODBCServ.Close()
        strSQLString = "SELECT * FROM Cti_Permissao_Ativo (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsPermissao = RSODBCSQL.ExecuteReader()
        ' With no active-dialing record for the resolved IdAcesso, every kind of call is denied.
        If Not rsPermissao.Read Then
            conexaoODBCServ.Close()
            Return False
        Else

            ' Type 2 is decided by DiscAutomat, 3 by AutoDial and 4 by Agendamento, each returning
            ' at once. Type 1 is refused only when DiscManual is '0'. Type 1 with any other value,
            ' and every type outside 1 to 4, continue to the number checks below.
            Select Case intTipoDiscagem
                Case 1
                    If rsPermissao("DiscManual") = "0" Then
                        conexaoODBCServ.Close()
                        Return False
                    End If
                Case 2
                    If rsPermissao("DiscAutomat").ToString = "1" Then
                        bolRetorno = True
                    End If
                    conexaoODBCServ.Close()
                    Return bolRetorno
                Case 3
                    If rsPermissao("AutoDial").ToString = "1" Then
                        bolRetorno = True
                    End If
                    conexaoODBCServ.Close()
                    Return bolRetorno
                Case 4
                    If rsPermissao("Agendamento").ToString = "1" Then
                        bolRetorno = True
                    End If
                    conexaoODBCServ.Close()
                    Return bolRetorno
            End Select

            ' Internal calls are decided by DiscInterna alone: '0' denies and anything else
            ' allows, without consulting prefix or area rules.
            If bolInterna Then
                If rsPermissao("DiscInterna").ToString = "0" Then
                    conexaoODBCServ.Close()
                    rsPermissao = Nothing
                    Return False
                End If
                bolRetorno = True
                conexaoODBCServ.Close()
                rsPermissao = Nothing
                Return bolRetorno
            End If

            ' Local and long-distance calls require their flag to be exactly '1', whereas
            ' international calls are allowed for any DiscInternac value other than '0', including
            ' an empty or NULL column.
            Dim bolInterurb As Boolean = IIf(rsPermissao("DiscInterurb").ToString = "1", True, False)
            Dim bolLocal As Boolean = IIf(rsPermissao("DiscLocal").ToString = "1", True, False)
            Dim bolInternac As Boolean = IIf(rsPermissao("DiscInternac").ToString = "0", False, True)
            ' With OutrosPrefix = '1', the specific-prefix rules in Cti_Permissao_Espec are
            ' consulted first. A match there decides the call outright and skips the general
            ' international, long-distance and local rules.
            If rsPermissao("OutrosPrefix").ToString = "1" Then
                'Verifica se pode discar em CODs especificos
                strSQLString = "SELECT Count(*) AS Total FROM Cti_Permissao_Espec (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
                conexaoODBCServ.Close()
                RSODBCSQL.CommandText = strSQLString
                conexaoODBCServ.Open()
                rsPermissao = RSODBCSQL.ExecuteReader()
                rsPermissao.Read()
                ' Total is compared as text against 0, which VB turns into a numeric comparison;
                ' with zero specific rows the whole block is skipped.
                If rsPermissao("Total").ToString > 0 Then
                    ' Numbers starting with '0' already carry carrier and area code. Otherwise the
                    ' fixed three-character lead and the local area code are prepended, so the
                    ' area code always sits at positions 4-5. Example: '34567890' with local area
                    ' '11' becomes '0211134567890'; positions 4-5 are '11' and the subscriber part
                    ' starts at position 6.
                    If Left(strTelefone, 1) = "0" Then
                        strAux = strTelefone
                    Else
                        strAux = "021" & ConsultaDDDLocal() & strTelefone
                    End If

                    strSQLString = "SELECT a.CodDDD, b.NumPrefixo, a.TipoPermissao,TamPrefixo = DATALENGTH(RTRIM(b.NumPrefixo)) "
                    strSQLString &= "FROM Cti_Permissao_Espec a (NOLOCK),"
                    strSQLString &= "Cti_Prefix_Espec b (NOLOCK) "
                    strSQLString &= "WHERE IdAcesso=" & CStr(lngCodAcesso) & " AND CodDDD=? "
                    ' The area-code parameter is added first because its '?' comes first in the
                    ' WHERE clause. CLng turns '11' into 11 and throws if those two characters are
                    ' not numeric.
                    RSODBCSQL.Parameters.AddWithValue("CodDDD", CLng(Mid(strAux, 4, 2)))
                    strSQLString &= "AND a.IdPrefixo = b.IdPrefixo "
                    ' Each length from 6 to 20 adds one candidate, the first 1, 2, up to 15
                    ' characters of the subscriber part, all combined with OR. For the
                    ' 13-character '0211134567890' the candidates run from '3' and '34' up to
                    ' '34567890', eight in all.
                    If Len(Trim(strAux)) >= 6 Then
                        strSQLString = strSQLString & "AND (NumPrefixo=?"
                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 1))
                        If Len(Trim(strAux)) >= 7 Then
                            strSQLString = strSQLString & " OR NumPrefixo=?"
                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 2))
                            If Len(Trim(strAux)) >= 8 Then
                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 3))
                                If Len(Trim(strAux)) >= 9 Then
                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 4))
                                    If Len(Trim(strAux)) >= 10 Then
                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 5))
                                        If Len(Trim(strAux)) >= 11 Then
                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 6))
                                            If Len(Trim(strAux)) >= 12 Then
                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 7))
                                                If Len(Trim(strAux)) >= 13 Then
                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 8))
                                                    If Len(Trim(strAux)) >= 14 Then
                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 9))
                                                        If Len(Trim(strAux)) >= 15 Then
                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 10))
                                                            If Len(Trim(strAux)) >= 16 Then
                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 11))
                                                                If Len(Trim(strAux)) >= 17 Then
                                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 12))
                                                                    If Len(Trim(strAux)) >= 18 Then
                                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 13))
                                                                        If Len(Trim(strAux)) >= 19 Then
                                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 14))
                                                                            If Len(Trim(strAux)) >= 20 Then
                                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strAux, 6, 15))
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Longest stored prefix first, and for equal lengths the lower TipoPermissao
                    ' first. The most specific rule therefore wins, and a deny (0) beats an allow
                    ' of the same length.
                    strSQLString = strSQLString & ") ORDER BY TamPrefixo Desc,TipoPermissao"

                    conexaoODBCServ.Close()
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    rsPermissao = RSODBCSQL.ExecuteReader()
                    If rsPermissao.Read Then
                        ' TipoPermissao 0 denies the call and any other value allows it; only the
                        ' first, most specific row counts.
                        If rsPermissao("TipoPermissao").ToString = 0 Then
                            conexaoODBCServ.Close()
                            rsPermissao = Nothing
                            Return False
                        Else
                            conexaoODBCServ.Close()
                            rsPermissao = Nothing
                            bolRetorno = True
                            Return bolRetorno
                        End If
                    Else
                        'Verifica se precisa do prefixo da operadora
                        If Left(strTelefone, 1) = "0" Then
                            ' With a leading '0', characters 2-3 are looked up as a carrier code.
                            ' If it exists, the part after the area code is also tried as a prefix
                            ' below.
                            strSQLString = "SELECT Count(*) AS Total FROM Cti_Operadora (NOLOCK) WHERE CodOperadora=?"
                            conexaoODBCServ.Close()
                            RSODBCSQL.CommandText = strSQLString
                            ' Earlier parameters are cleared first; otherwise they, not the
                            ' carrier code, would be bound to this query's single '?'.
                            RSODBCSQL.Parameters.Clear()
                            ' CLng throws when characters 2-3 are not digits.
                            RSODBCSQL.Parameters.AddWithValue("CodOperadora", CLng(Mid(strTelefone, 2, 2)))
                            conexaoODBCServ.Open()
                            rsPermissao = RSODBCSQL.ExecuteReader()
                            rsPermissao.Read()
                            If rsPermissao("Total").ToString > 0 Then
                                bolOperadora = True
                            End If
                        End If

                        ' Cleared again because the carrier query's parameter, or the
                        ' area-specific query's parameters when there was no leading '0', are
                        ' still attached.
                        RSODBCSQL.Parameters.Clear()
                        strSQLString = "SELECT a.CodDDD, b.NumPrefixo, a.TipoPermissao,TamPrefixo = DATALENGTH(RTRIM(b.NumPrefixo)) "
                        strSQLString &= "FROM Cti_Permissao_Espec a (NOLOCK),"
                        strSQLString &= "Cti_Prefix_Espec b (NOLOCK) "
                        ' Second pass: rules stored with CodDDD = 0 are matched against the number
                        ' as typed, from its first character. For '34567890' the candidates run
                        ' from '3' up to the whole number, at most 15 characters.
                        strSQLString = strSQLString & "WHERE IdAcesso=" & CStr(lngCodAcesso) & " AND CodDDD=0 "
                        strSQLString &= "AND a.IdPrefixo = b.IdPrefixo "
                        If Len(Trim(strTelefone)) >= 1 Then
                            strSQLString = strSQLString & "AND (NumPrefixo=?"
                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 1))
                            If Len(Trim(strTelefone)) >= 2 Then
                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 2))
                                If Len(Trim(strTelefone)) >= 3 Then
                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 3))
                                    If Len(Trim(strTelefone)) >= 4 Then
                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 4))
                                        If Len(Trim(strTelefone)) >= 5 Then
                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 5))
                                            If Len(Trim(strTelefone)) >= 6 Then
                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 6))
                                                If Len(Trim(strTelefone)) >= 7 Then
                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 7))
                                                    If Len(Trim(strTelefone)) >= 8 Then
                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 8))
                                                        If Len(Trim(strTelefone)) >= 9 Then
                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 9))
                                                            If Len(Trim(strTelefone)) >= 10 Then
                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 10))
                                                                If Len(Trim(strTelefone)) >= 11 Then
                                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 11))
                                                                    If Len(Trim(strTelefone)) >= 12 Then
                                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 12))
                                                                        If Len(Trim(strTelefone)) >= 13 Then
                                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 13))
                                                                            If Len(Trim(strTelefone)) >= 14 Then
                                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 14))
                                                                                If Len(Trim(strTelefone)) >= 15 Then
                                                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 1, 15))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' When the carrier code exists, the part from position 6 is tried as well,
                        ' in lengths 1 to 15, so a rule stored without carrier and area code still
                        ' matches a fully qualified number. These parameters follow the earlier
                        ' ones, matching the order of their placeholders.
                        If bolOperadora Then
                            If Len(Trim(strTelefone)) >= 6 Then
                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 1))
                                If Len(Trim(strTelefone)) >= 7 Then
                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 2))
                                    If Len(Trim(strTelefone)) >= 8 Then
                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 3))
                                        If Len(Trim(strTelefone)) >= 9 Then
                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 4))
                                            If Len(Trim(strTelefone)) >= 10 Then
                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 5))
                                                If Len(Trim(strTelefone)) >= 11 Then
                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 6))
                                                    If Len(Trim(strTelefone)) >= 12 Then
                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 7))
                                                        If Len(Trim(strTelefone)) >= 13 Then
                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 8))
                                                            If Len(Trim(strTelefone)) >= 14 Then
                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 9))
                                                                If Len(Trim(strTelefone)) >= 15 Then
                                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 10))
                                                                    If Len(Trim(strTelefone)) >= 16 Then
                                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 11))
                                                                        If Len(Trim(strTelefone)) >= 17 Then
                                                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 12))
                                                                            If Len(Trim(strTelefone)) >= 18 Then
                                                                                strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 13))
                                                                                If Len(Trim(strTelefone)) >= 19 Then
                                                                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 14))
                                                                                    If Len(Trim(strTelefone)) >= 20 Then
                                                                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                                                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", Mid(strTelefone, 6, 15))
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        strSQLString = strSQLString & ") ORDER BY TamPrefixo Desc,TipoPermissao"

                        conexaoODBCServ.Close()
                        RSODBCSQL.CommandText = strSQLString
                        conexaoODBCServ.Open()
                        rsPermissao = RSODBCSQL.ExecuteReader()
                        ' If no rule matches in either pass, the decision is left to the general
                        ' checks after this block.
                        If rsPermissao.Read Then
                            If rsPermissao("TipoPermissao").ToString = 0 Then
                                conexaoODBCServ.Close()
                                rsPermissao = Nothing
                                Return False
                            Else
                                bolRetorno = True
                                conexaoODBCServ.Close()
                                rsPermissao = Nothing
                                Return bolRetorno
                            End If
                        End If

                    End If

                End If
            End If

            ' Numbers starting with '00' are international and need bolInternac.
            If Left(strTelefone, 2) = "00" Then
                'Internacional
                If Not bolInternac Then
                    conexaoODBCServ.Close()
                    rsPermissao = Nothing
                    Return False
                End If

                'Só vai verificar cadastros de DDI se DDI estiver cadastrado na acesso para o segmento
                strSQLString = "SELECT Count(*) AS Total FROM Cti_Permissao_DDI (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
                ' The DDI list restricts calls only when the access record has at least one
                ' Cti_Permissao_DDI row; with none, any country code passes.
                conexaoODBCServ.Close()
                RSODBCSQL.CommandText = strSQLString
                RSODBCSQL.Parameters.Clear()
                conexaoODBCServ.Open()
                rsPermissao = RSODBCSQL.ExecuteReader()
                rsPermissao.Read()
                If rsPermissao("Total").ToString <> 0 Then
                    strSQLString = "SELECT TOP 1 CodDDI FROM Cti_Permissao_DDI (NOLOCK) WHERE IdAcesso=" & lngCodAcesso & " "
                    strSQLString = strSQLString & "AND (CodDDI=? "
                    ' Country-code candidates are the 1, 2 and 3 characters from position 5; for
                    ' '00214412345' they are 4, 44 and 441. CLng drops leading zeros and throws on
                    ' non-digits.
                    RSODBCSQL.Parameters.AddWithValue("CodDDI", CLng(Mid(strTelefone, 5, 1)))
                    strSQLString = strSQLString & "OR CodDDI=? "
                    RSODBCSQL.Parameters.AddWithValue("CodDDI", CLng(Mid(strTelefone, 5, 2)))
                    strSQLString = strSQLString & "OR CodDDI=?)"
                    RSODBCSQL.Parameters.AddWithValue("CodDDI", CLng(Mid(strTelefone, 5, 3)))
                    conexaoODBCServ.Close()
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    rsPermissao = RSODBCSQL.ExecuteReader()
                    If Not rsPermissao.Read Then
                        conexaoODBCServ.Close()
                        rsPermissao = Nothing
                        Return False
                    End If
                End If
            Else

                strAux = strTelefone
                ' More than 10 characters counts as long distance and needs bolInterurb. Up to 10
                ' counts as local, needs bolLocal, and is padded into the carrier/area layout with
                ' the local area code.
                If strTelefone.Length > 10 Then
                    'Interurbano
                    If Not bolInterurb Then
                        conexaoODBCServ.Close()
                        rsPermissao = Nothing
                        Return False
                    End If
                Else

                    'Local
                    If Not bolLocal Then
                        conexaoODBCServ.Close()
                        rsPermissao = Nothing
                        Return False
                    End If
                    strAux = "021" & ConsultaDDDLocal() & strTelefone

                End If
                'Só vai verificar cadastros de DDD se DDD estiver cadastrado na acesso para o segmento
                strSQLString = "SELECT Count(*) AS Total FROM Cti_Permissao_DDD (NOLOCK) WHERE IdAcesso=" & lngCodAcesso
                ' As with DDI, area-code rules apply only when the access record lists at least
                ' one Cti_Permissao_DDD row.
                conexaoODBCServ.Close()
                RSODBCSQL.CommandText = strSQLString
                RSODBCSQL.Parameters.Clear()
                conexaoODBCServ.Open()
                rsPermissao = RSODBCSQL.ExecuteReader()
                rsPermissao.Read()
                If rsPermissao("Total").ToString <> 0 Then
                    strSQLString = "SELECT * FROM Cti_Permissao_DDD (NOLOCK) WHERE IdAcesso=" & lngCodAcesso & " AND CodDDD=?"
                    ' Positions 4-5 of strAux hold the area code for both long-distance and padded
                    ' local numbers.
                    RSODBCSQL.Parameters.AddWithValue("CodDDD", CLng(Mid(strAux, 4, 2)))
                    conexaoODBCServ.Close()
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    rsPermissao = RSODBCSQL.ExecuteReader()
                    If Not rsPermissao.Read Then
                        ' An unlisted area code is still allowed when it equals the company's
                        ' local one, so padded local numbers pass even if that code is missing
                        ' from the list.
                        If Not ConsultaDDDLocal() = Mid(strAux, 4, 2) Then
                            conexaoODBCServ.Close()
                            rsPermissao = Nothing
                            Return False
                        End If
                    Else
                        ' A listed area code whose first matching row has a non-empty NumPrefixo
                        ' restricts calls to those prefixes. The query is repeated, requiring
                        ' NumPrefixo to equal one of the first 1 to 4 subscriber digits.
                        If rsPermissao("NumPrefixo").ToString <> "" Then
                            RSODBCSQL.Parameters.Clear()
                            strSQLString = "SELECT * FROM Cti_Permissao_DDD (NOLOCK) WHERE IdAcesso=" & lngCodAcesso & " AND CodDDD=? "
                            RSODBCSQL.Parameters.AddWithValue("CodDDD", CLng(Mid(strAux, 4, 2)))
                            ' Example: for '0211134567890' the candidates are 3, 34, 345 and 3456,
                            ' converted with CLng so leading zeros are dropped.
                            If Len(Trim(strAux)) >= 6 Then
                                strSQLString = strSQLString & "AND (NumPrefixo=?"
                                RSODBCSQL.Parameters.AddWithValue("NumPrefixo", CLng(Mid(strAux, 6, 1)))
                                If Len(Trim(strAux)) >= 7 Then
                                    strSQLString = strSQLString & " OR NumPrefixo=?"
                                    RSODBCSQL.Parameters.AddWithValue("NumPrefixo", CLng(Mid(strAux, 6, 2)))
                                    If Len(Trim(strAux)) >= 8 Then
                                        strSQLString = strSQLString & " OR NumPrefixo=?"
                                        RSODBCSQL.Parameters.AddWithValue("NumPrefixo", CLng(Mid(strAux, 6, 3)))
                                        If Len(Trim(strAux)) >= 9 Then
                                            strSQLString = strSQLString & " OR NumPrefixo=?"
                                            RSODBCSQL.Parameters.AddWithValue("NumPrefixo", CLng(Mid(strAux, 6, 4)))
                                        End If
                                    End If
                                End If
                                strSQLString = strSQLString & ")"
                            End If
                            conexaoODBCServ.Close()
                            RSODBCSQL.CommandText = strSQLString
                            conexaoODBCServ.Open()
                            rsPermissao = RSODBCSQL.ExecuteReader()
                            If Not rsPermissao.Read Then
                                conexaoODBCServ.Close()
                                rsPermissao = Nothing
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached only when every applicable rule passed.
            bolRetorno = True
        End If
        conexaoODBCServ.Close()
        rsPermissao = Nothing

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Registers an outgoing call through Sp_GravaChamadaAtiva and returns the trimmed first column
    ''' of its first result row, or an empty string when nothing comes back. The return type is not
    ''' declared, so callers receive the value as Object.
    ''' </summary>
    Public Function IncluiRegistroChamadaAtiva(ByVal strAssinanteExterno As String, ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long, ByVal strRamalLogico As String, ByVal intInterna As Integer)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim strAux As String = ""
        Dim strNumChamadaAtiva As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        rsRegistro = Nothing
        strAux = ""
        strNumChamadaAtiva = ""

        'Carrega a proxima iteração
        strSQLString = "EXEC Sp_GravaChamadaAtiva ?," & lngCodAgente & "," & lngCodGrupo & ",?,'" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "'," & intInterna
        ' Arguments in order: subscriber (?), agent, group, extension (?), current time as
        ' 'MM/dd/yyyy HH:mm:ss', internal flag; the two parameters are added in the same order as
        ' their placeholders.
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.Parameters.AddWithValue("AssinanteExterno", If(strAssinanteExterno, ""))
        RSODBCSQL.Parameters.AddWithValue("RamalLogico", If(strRamalLogico, ""))
        conexaoODBCServ.Open()
        rsRegistro = RSODBCSQL.ExecuteReader()
        If rsRegistro.Read() Then
            If rsRegistro(0).ToString <> "" Then
                strNumChamadaAtiva = Trim(rsRegistro(0))
            End If
        End If
        conexaoODBCServ.Close()

        Return strNumChamadaAtiva

    End Function

    ''' <summary>
    ''' Records an agent state change in Cti_Estado_Agente. Every open row (DataFim NULL) for the
    ''' agent and group is first closed with the database time, then a new row is inserted. A logout
    ''' row is inserted already closed, with DataIni equal to DataFim; any other state stays open
    ''' until the next change. Calls with an agent or group code below 1 write nothing.
    ''' </summary>
    Public Sub IncluiRegistroEstadoAgente(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long, ByVal strHoraString As String, ByVal intEstadoAgente As ictiEstadoAgente, ByVal lngMotivoPausaProdutiva As Long, ByVal bytEstadoRamal As Byte, ByVal bolAtivo As Boolean, ByVal bolReceptivo As Boolean, ByVal bolReceptivoPrioritario As Boolean)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String
        Dim strAux As String = ""
        Dim lngMotivoPausaAutomatica As Long
        Dim intAtivo As Integer
        Dim intReceptivo As Integer

        ' Every call, including those the guard below rejects, first blocks the calling thread for
        ' 50 ms.
        System.Threading.Thread.Sleep(50)

        If lngCodAgente < 1 Or lngCodGrupo < 1 Then
            Exit Sub
        End If

        ' Flags are stored as integers. Ativo is 1 or 0. Receptivo is 1 when bolReceptivo is set,
        ' otherwise 2 when only bolReceptivoPrioritario is set, otherwise 0.
        If bolAtivo Then
            intAtivo = 1
        End If

        If bolReceptivo Then
            intReceptivo = 1
        ElseIf bolReceptivoPrioritario Then
            intReceptivo = 2
        End If

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)

        Try
            RSODBCSQL = conexaoODBCServ.CreateCommand()

            Try
                If intEstadoAgente = ictiEstadoAgente.AgenteLogout Then

                    strSQLString = "UPDATE Cti_Estado_Agente "
                    strSQLString &= " SET DataFim = GETDATE() "
                    ' Closes the current state before the new row is added, so after this method
                    ' there is one open row for the agent and group at most.
                    strSQLString &= " WHERE CodGrupo=" & CStr(lngCodGrupo) & " AND CodAgente=" & CStr(lngCodAgente) & "AND DataFim is NULL"
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    RSODBCSQL.ExecuteNonQuery()
                    conexaoODBCServ.Close()


                    strSQLString = "INSERT INTO Cti_Estado_Agente"
                    strSQLString = strSQLString & "(CodGrupo,CodAgente,DataIni,DataFim,CodEstado,CodMotivo,EstadoRamal,Ativo,Receptivo) "
                    strSQLString = strSQLString & "VALUES("
                    strSQLString = strSQLString & CStr(lngCodGrupo) & "," & CStr(lngCodAgente) & ",GETDATE(),GETDATE(),"
                    ' CodEstado is the enum's integer value, so AgenteLogout is stored as 4;
                    ' CodMotivo receives lngMotivoPausaProdutiva for every state.
                    strSQLString = strSQLString & CStr(CInt(intEstadoAgente)) & "," & CStr(lngMotivoPausaProdutiva) & "," & CStr(bytEstadoRamal) & "," & CStr(intAtivo) & "," & CStr(intReceptivo) & ")"
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    RSODBCSQL.ExecuteNonQuery()
                    conexaoODBCServ.Close()
                Else
                    strSQLString = "UPDATE Cti_Estado_Agente "
                    strSQLString &= " SET DataFim = GETDATE() "
                    strSQLString &= " WHERE CodGrupo=" & CStr(lngCodGrupo) & " AND CodAgente=" & CStr(lngCodAgente) & "AND DataFim is NULL"
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    RSODBCSQL.ExecuteNonQuery()
                    conexaoODBCServ.Close()

                    strSQLString = "INSERT INTO Cti_Estado_Agente"
                    strSQLString = strSQLString & "(CodGrupo,CodAgente,DataIni,DataFim,CodEstado,CodMotivo,EstadoRamal,Ativo,Receptivo) "
                    strSQLString = strSQLString & "VALUES("
                    ' DataFim NULL marks this row as the agent's current state; the next call, or
                    ' AtualizaQuedaServidor, closes it.
                    strSQLString = strSQLString & CStr(lngCodGrupo) & "," & CStr(lngCodAgente) & ",GETDATE(),NULL,"
                    strSQLString = strSQLString & CStr(CInt(intEstadoAgente)) & "," & CStr(lngMotivoPausaProdutiva) & "," & CStr(bytEstadoRamal) & "," & CStr(intAtivo) & "," & CStr(intReceptivo) & ")"
                    RSODBCSQL.CommandText = strSQLString
                    conexaoODBCServ.Open()
                    RSODBCSQL.ExecuteNonQuery()
                    conexaoODBCServ.Close()
                End If
            Finally
                If Not RSODBCSQL Is Nothing Then CType(RSODBCSQL, IDisposable).Dispose()
            End Try

            conexaoODBCServ.Dispose()
        Finally
            If Not conexaoODBCServ Is Nothing Then CType(conexaoODBCServ, IDisposable).Dispose()
        End Try


        objParametro = Nothing
        objLog = Nothing

    End Sub

    ''' <summary>
    ''' Updates NumAssinanteB of an active call with the number that actually rang, but only when it
    ''' differs from the dialed number. Leading zeros are stripped from both before comparing, and
    ''' nothing is written when the dialed number is longer. Example: '0011987' and '11987' both
    ''' become '11987', so nothing is written; '987' against '11987' is written.
    ''' </summary>
    Public Sub AtualizaTelefoneChamdaAtiva(ByVal NumChamadaAtiva As Long, ByVal NumeroChamado As String, ByVal NumeroTocando As String)

        Dim objLog As clsLog
        Dim strSQLString As String

        Dim numero As String = NumeroChamado.Trim
        Dim numeroToc As String = NumeroTocando.Trim

        ' Mid returns '' once the string is used up, so an all-zero number ends as '' and the loop
        ' stops.
        While Mid(numero, 1, 1) = "0"
            numero = Mid(numero, 2)
        End While

        While Mid(numeroToc, 1, 1) = "0"
            numeroToc = Mid(numeroToc, 2)
        End While

        If numero = numeroToc Then
            Exit Sub
        End If

        If numero.Length > numeroToc.Length Then
            Exit Sub
        End If

        Dim objParametro As New clsParametro
        objLog = New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)

        Try
            RSODBCSQL = conexaoODBCServ.CreateCommand

            Try
                strSQLString = "UPDATE CTI_CHAMADA_ATIVA "
                strSQLString = strSQLString & " SET NumAssinanteB = ? "
                strSQLString = strSQLString & " WHERE NumChamada=" & CStr(NumChamadaAtiva)
                RSODBCSQL.CommandText = strSQLString
                ' The stored value is NumeroTocando as received, untrimmed and with its leading
                ' zeros.
                RSODBCSQL.Parameters.AddWithValue("NumAssinanteB", NumeroTocando)
                conexaoODBCServ.Open()
                RSODBCSQL.ExecuteNonQuery()
                conexaoODBCServ.Close()
            Finally
                If Not RSODBCSQL Is Nothing Then CType(RSODBCSQL, IDisposable).Dispose()
            End Try

            conexaoODBCServ.Dispose()
        Finally
            If Not conexaoODBCServ Is Nothing Then CType(conexaoODBCServ, IDisposable).Dispose()
        End Try

        objParametro = Nothing
        objLog = Nothing


    End Sub

    ''' <summary>
    ''' Returns NumMaxPausa for the group, or 999 when the group does not exist or the column is
    ''' NULL. The Finally disposes the connection on every exit, including the early returns.
    ''' </summary>
    Public Function ConsultaNumMaxPausa(ByVal lngCodGrupo As Long) As Integer

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsTempo As OdbcDataReader
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        Try
        conexaoODBCServ.Open()
        strSQLString = "SELECT NumMaxPausa FROM Cti_Grupo(NOLOCK) WHERE CodGrupo=" & lngCodGrupo
        RSODBCSQL.CommandText = strSQLString
        rsTempo = RSODBCSQL.ExecuteReader()
        If Not rsTempo.Read Then
            Return 999
        End If

        If IsDBNull(rsTempo.Item("NumMaxPausa")) Then
            Return 999
        End If

        Return CInt(rsTempo("NumMaxPausa"))
        Finally
            If Not conexaoODBCServ Is Nothing Then CType(conexaoODBCServ, IDisposable).Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Tells whether an agent may chat with a destination agent. A caller with group code 0 is
    ''' always allowed. Otherwise the CodPermissao 8 assignment (agent, then group-wide) gives an
    ''' IdAcesso, and the chat is granted by a Cti_Permissao_Chat row for that IdAcesso and the
    ''' destination group. No assignment means False.
    ''' </summary>
    Public Function ConsultaPermissaoChat(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long, ByVal lngCodAgenteDestino As Long, ByVal lngCodGrupoDestino As Long) As Boolean

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsPermissao As OdbcDataReader
        Dim strSQLString As String
        Dim bolRetorno As Boolean = False
        Dim lngCodAcesso As Long

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngCodGrupo = 0 Then
            Return True
        End If

        conexaoODBCServ.Open()

        strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=8 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
        RSODBCSQL.CommandText = strSQLString
        rsPermissao = RSODBCSQL.ExecuteReader()
        If Not rsPermissao.Read Then
            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=8 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
            conexaoODBCServ.Close()
            conexaoODBCServ.Open()
            RSODBCSQL.CommandText = strSQLString
            rsPermissao = RSODBCSQL.ExecuteReader()
            If Not rsPermissao.Read Then
                'Nem para o grupo existe permissao
                conexaoODBCServ.Close()
                ' Exit Function returns the Boolean default, False.
                Exit Function
            End If
        End If

        lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

        strSQLString = "SELECT * FROM Cti_Permissao_Chat (NOLOCK) WHERE IdAcesso=" & lngCodAcesso & " "
        ' The destination group must match exactly; CodAgente 0 in the chat table grants every
        ' agent of that group.
        strSQLString = strSQLString & "AND CodGrupo=" & CStr(lngCodGrupoDestino) & " " & "AND (CodAgente=" & CStr(lngCodAgenteDestino) & " "
        strSQLString = strSQLString & "OR CodAgente=0)"
        conexaoODBCServ.Close()
        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        rsPermissao = RSODBCSQL.ExecuteReader()
        If rsPermissao.Read Then
            bolRetorno = True
        End If
        conexaoODBCServ.Close()

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Stores txtCriptografa(strNovaSenha, 1) as the password of each Cti_Agentes row with the
    ''' given Apelido. ValidaLogin later compares logins against this same transformation. Returns 1
    ''' once the UPDATE runs, whether or not a row matched; failures throw instead. The parameters
    ''' are untyped and arrive as Object.
    ''' </summary>
    Public Function AtualizaSenha(ByVal strApelido, ByVal strNovaSenha) As Integer

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String
        Dim lngRetorno As Integer

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        conexaoODBCServ.Open()
        strSQLString = "UPDATE Cti_Agentes SET Senha=? "
        strSQLString = strSQLString & "WHERE Apelido=?"
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.Parameters.AddWithValue("Senha", If(txtCriptografa(strNovaSenha, 1), ""))
        RSODBCSQL.Parameters.AddWithValue("Apelido", If(strApelido, ""))
        RSODBCSQL.ExecuteNonQuery()
        lngRetorno = 1
        conexaoODBCServ.Close()
        Return lngRetorno

    End Function

    ''' <summary>
    ''' Registers an audio recording through Sp_GravaGravacaoAudio and returns the id from the first
    ''' column of the first result row, or 0 when there is none or it is NULL. A given file name is
    ''' bound as a parameter with '.mp3' appended. Without one, a name is built from a fixed prefix,
    ''' the group and agent codes padded to four digits, and the start time, and written into the
    ''' SQL text.
    ''' </summary>
    Public Function IncluiRegistroGravacaoAudio(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long, ByVal lngCodAtendimento As Long, ByVal lngCodMotivo As Long, ByVal strObservacao As String, ByVal strHoraIni As String, Optional ByVal strCaminho As String = "", Optional ByVal strArquivo As String = "") As Long

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim lngIdGravacao As Long = 0
        Dim strAno As String
        Dim strMes As String
        Dim strDia As String
        Dim strHora As String
        Dim strMin As String
        Dim strSeg As String
        Dim strDataArquivo As String
        Dim parameter As System.Reflection.CustomAttributeTypedArgument

        ' strHoraIni is read by position as 'MM/dd/yyyy HH:mm:ss' and rearranged into
        ' 'yyyyMMdd-HHmmss' for the file name; a different layout yields a misplaced stamp, not an
        ' error.
        strAno = Mid(strHoraIni, 7, 4)
        strMes = Left(strHoraIni, 2)
        strDia = Mid(strHoraIni, 4, 2)
        strHora = Mid(strHoraIni, 12, 2)
        strMin = Mid(strHoraIni, 15, 2)
        strSeg = Mid(strHoraIni, 18, 2)

        strDataArquivo = strAno & strMes & strDia & "-" & strHora & strMin & strSeg

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        ' Placeholders in order: start time, observation, path, then the optional file name. The
        ' parameters are added in the same order, so the fourth must stay last.
        strSQLString = "EXEC Sp_GravaGravacaoAudio " & lngCodGrupo & "," & lngCodAgente & "," & lngCodAtendimento & ",?," & lngCodMotivo & ",?,?,"
        RSODBCSQL.Parameters.AddWithValue("HoraIni", If(strHoraIni, ""))
        RSODBCSQL.Parameters.AddWithValue("Observacao", Trim(strObservacao))
        RSODBCSQL.Parameters.AddWithValue("Caminho", If(strCaminho, ""))

        ' A non-blank file name from the caller gets '.mp3' appended and is bound to the fourth
        ' '?'.
        If Not strArquivo.Trim = "" Then
            strArquivo &= ".mp3"
            strSQLString &= "?"
            RSODBCSQL.Parameters.AddWithValue("Arquivo", strArquivo.Trim)
        Else
            ' Without a file name, one of two prefixes is chosen by whether a marker text appears
            ' in the first constructor argument of the entry assembly's custom attribute at index
            ' 5. The choice therefore depends on the order in which the assembly's attributes are
            ' listed.
            parameter = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributesData()(5).ConstructorArguments(0)
            If InStr(parameter.Value, "LanmeZo") > 0 Then
                strArquivo = "LanmeZo_"
                ' Example: group 7 and agent 42 give '<prefix>_0007_0042_yyyyMMdd-HHmmss.mp3'.
                ' strArquivo is ByVal, so the caller never sees this name; only the SQL literal
                ' carries it.
                strArquivo &= String.Format("{0:D4}", lngCodGrupo) & "_" & String.Format("{0:D4}", lngCodAgente) & "_" & strDataArquivo & ".mp3"
                strSQLString &= "'LanmeZo_"
                strSQLString &= String.Format("{0:D4}", lngCodGrupo) & "_" & String.Format("{0:D4}", lngCodAgente) & "_" & strDataArquivo & ".mp3'"
            Else
                strArquivo = "Phoenix_"
                strArquivo &= String.Format("{0:D4}", lngCodGrupo) & "_" & String.Format("{0:D4}", lngCodAgente) & "_" & strDataArquivo & ".mp3"
                strSQLString &= "'Phoenix_"
                strSQLString &= String.Format("{0:D4}", lngCodGrupo) & "_" & String.Format("{0:D4}", lngCodAgente) & "_" & strDataArquivo & ".mp3'"
            End If
        End If

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        rsRegistro = RSODBCSQL.ExecuteReader()
        ' The procedure's first result column is taken as the recording id; NULL leaves 0.
        If rsRegistro.Read() Then
            If Not IsDBNull(rsRegistro(0)) Then
                lngIdGravacao = CLng(rsRegistro(0))
            End If
        End If
        conexaoODBCServ.Close()

        Return lngIdGravacao
    End Function


    ''' <summary>
    ''' Sets NomeArquivo on the recording row lngIdGravacao; a Nothing name is written as an empty
    ''' string.
    ''' </summary>
    Public Sub AtualizaRegistroGravaAudio(ByVal lngIdGravacao As Long, ByVal strArquivo As String)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()


        conexaoODBCServ.ConnectionString = objParametro.StringConexao

        strSQLString = "UPDATE Cti_Grava_Atend SET NomeArquivo=? WHERE IdGravacao=" & lngIdGravacao
        RSODBCSQL.Parameters.AddWithValue("NomeArquivo", If(strArquivo, ""))
        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Returns one inner Collection per Cti_Ramal row, keyed 'NumRamal' and 'DescrRamal', so
    ''' callers read the values by key.
    ''' </summary>
    Public Function ConsultaDescricaoRamal() As Collection

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRetorno As OdbcDataReader
        Dim strSQLString As String
        Dim collAux As Collection
        Dim collRetorno As New Collection

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT NumRamal,DescrRamal FROM Cti_Ramal (NOLOCK)"
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsRetorno = RSODBCSQL.ExecuteReader()

        While rsRetorno.Read()
            collAux = New Collection
            ' CStr of NumRamal throws on NULL, so every Cti_Ramal row needs a number.
            collAux.Add(CStr(rsRetorno("NumRamal")), "NumRamal")
            ' NULL descriptions become '' before truncation; a 50-character description keeps only
            ' its first 40 characters.
            collAux.Add(Left(IIf(IsDBNull(rsRetorno("DescrRamal")), "", rsRetorno("DescrRamal")), 40), "DescrRamal")
            collRetorno.Add(collAux)
        End While

        rsRetorno.Close()
        rsRetorno = Nothing
        conexaoODBCServ.Close()

        Return collRetorno

    End Function

    ''' <summary>
    ''' Tells whether the agent may transfer to strRamal. With no CodPermissao 6 assignment for the
    ''' agent or the group, transfers are unrestricted and True is returned. Once an assignment
    ''' exists, only extensions listed in Cti_Permissao_Transfer for its IdAcesso are allowed.
    ''' </summary>
    Public Function ConsultaPermissaoTransferencia(ByVal lngCodAgente As Long, ByVal lngCodGrupo As Long, ByVal strRamal As String) As Boolean


        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsPermissao As OdbcDataReader
        Dim strSQLString As String
        Dim bolRetorno As Boolean = False
        Dim lngCodAcesso As Long

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        conexaoODBCServ.Open()

        strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=6 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=" & lngCodAgente
        RSODBCSQL.CommandText = strSQLString
        rsPermissao = RSODBCSQL.ExecuteReader()
        If Not rsPermissao.Read Then
            strSQLString = "SELECT * FROM Cti_Permissao_Grupo_Agente (NOLOCK) WHERE CodPermissao=6 AND CodGrupo=" & lngCodGrupo & " AND CodAgente=0"
            conexaoODBCServ.Close()
            RSODBCSQL.CommandText = strSQLString
            conexaoODBCServ.Open()
            rsPermissao = RSODBCSQL.ExecuteReader()
            If Not rsPermissao.Read Then
                'Nem para o grupo existe permissao
                conexaoODBCServ.Close()
                Return True
            End If
        End If

        lngCodAcesso = CLng(rsPermissao("IdAcesso").ToString)

        strSQLString = "SELECT * FROM Cti_Permissao_Transfer (NOLOCK) WHERE IdAcesso=" & lngCodAcesso & " "
        strSQLString = strSQLString & "AND NumRamal=?"
        conexaoODBCServ.Close()
        RSODBCSQL.CommandText = strSQLString
        ' The command carries no other parameters at this point, so this value goes to the
        ' NumRamal placeholder; a Nothing extension becomes ''.
        RSODBCSQL.Parameters.AddWithValue("NumRamal", If(strRamal, ""))
        conexaoODBCServ.Open()
        rsPermissao = RSODBCSQL.ExecuteReader()
        If rsPermissao.Read Then
            bolRetorno = True
        End If
        conexaoODBCServ.Close()

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Closes an attendance by setting HoraFim to the server's local time as 'MM/dd/yyyy HH:mm:ss',
    ''' and also overwrites Receptiva when strStatus is not empty. Codes below 1 are ignored.
    ''' </summary>
    Public Sub AtualizaRegistroAtendimento(ByVal lngCodAtendimento As Long, ByVal strStatus As String)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngCodAtendimento < 1 Then
            Exit Sub
        End If

        If strStatus = "" Then
            strSQLString = "UPDATE Cti_Atendimento SET HoraFim='" & String.Format("{0:MM/dd/yyyy HH:mm:ss}", Now) & "' WHERE CodAtendimento=" & CStr(lngCodAtendimento)
        Else
            strSQLString = "UPDATE Cti_Atendimento SET HoraFim='" & String.Format("{0:MM/dd/yyyy HH:mm:ss}", Now) & "' ,Receptiva=? WHERE CodAtendimento=" & CStr(lngCodAtendimento)
            ' strStatus is bound to the single '?', which exists only in this variant of the
            ' statement.
            RSODBCSQL.Parameters.AddWithValue("Receptiva", strStatus)
        End If

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Overwrites Receptiva of one attendance without touching its times; codes below 1 are ignored
    ''' and Nothing is stored as ''.
    ''' </summary>
    Public Sub AtualizaStatusAtendimento(ByVal lngCodAtendimento As Long, ByVal strStatus As String)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngCodAtendimento < 1 Then
            Exit Sub
        End If
        strSQLString = "UPDATE Cti_Atendimento SET Receptiva=? WHERE CodAtendimento=" & CStr(lngCodAtendimento)
        RSODBCSQL.Parameters.AddWithValue("Receptiva", If(strStatus, ""))

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Creates an attendance through Sp_GravaAtendimento, stamped with the local time, and returns
    ''' the code from the first column of the first result row. Returns 0 when nothing or an empty
    ''' value comes back. lngCodAtendimentoOrig is passed to the procedure unchanged.
    ''' </summary>
    Public Function IncluiRegistroAtendimento(ByVal lngNumChamada As Long, ByVal lngCodGrupo As Long, ByVal lngCodAgente As Long, ByVal strRamal As String, ByVal lngCodAtendimentoOrig As Long, ByVal strReceptiva As String) As Long

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim strAux As String = ""
        Dim lngCodAtendimento As Long = 0

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        'Carrega a proxima iteração
        strSQLString = "EXEC Sp_GravaAtendimento " & CStr(lngNumChamada) & "," & CStr(lngCodGrupo) & "," & CStr(lngCodAgente) & ",'" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',?," & CStr(lngCodAtendimentoOrig) & ",?"
        ' Arguments in order: call number, group, agent, time, extension (?), original attendance
        ' code, receptive flag (?); the two parameters are added in the order of their
        ' placeholders.
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.Parameters.AddWithValue("Ramal", If(strRamal, ""))
        RSODBCSQL.Parameters.AddWithValue("Receptiva", If(strReceptiva, ""))
        conexaoODBCServ.Open()
        rsRegistro = RSODBCSQL.ExecuteReader()
        If rsRegistro.Read() Then
            If rsRegistro(0).ToString <> "" Then
                lngCodAtendimento = CLng(rsRegistro(0))
            End If
        End If
        conexaoODBCServ.Close()

        Return lngCodAtendimento

    End Function

    ''' <summary>
    ''' Closes or marks an incoming call in Cti_Chamada. With bolSaidaEspera, only HoraSaidaEspera
    ''' is stamped and Abandonada becomes 'F' for bolFiltroDesligou, 'A' for bolAbortadaSistema,
    ''' else 'N'. Without it, the first true flag wins: bolAbandonada 'S' with both times,
    ''' bolFiltroDesligou 'F' without times, bolClienteDesligou 'C', bolNaoAtendida 'P', bolCallBack
    ''' both times; with none set, only HoraSaida. Call numbers below 1 are ignored.
    ''' </summary>
    Public Sub AtualizaRegistroChamada(ByVal lngNumChamada As Integer, Optional ByVal bolSaidaEspera As Boolean = False, Optional ByVal bolAbandonada As Boolean = False, Optional ByVal bolClienteDesligou As Boolean = False, Optional ByVal bolFiltroDesligou As Boolean = False, Optional ByVal bolAbortadaSistema As Boolean = False, Optional ByVal bolNaoAtendida As Boolean = False, Optional ByVal bolCallBack As Boolean = False)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngNumChamada < 1 Then
            Exit Sub
        End If

        strSQLString = "UPDATE Cti_Chamada SET "
        If bolSaidaEspera Then
            If bolFiltroDesligou Then
                strSQLString = strSQLString & "HoraSaidaEspera='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='F' WHERE NumChamada=" & CStr(lngNumChamada)
            ElseIf bolAbortadaSistema Then
                strSQLString = strSQLString & "HoraSaidaEspera='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='A' WHERE NumChamada=" & CStr(lngNumChamada)
            Else
                strSQLString = strSQLString & "HoraSaidaEspera='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='N' WHERE NumChamada=" & CStr(lngNumChamada)
            End If
        Else
            If bolAbandonada Then
                strSQLString = strSQLString & "HoraSaidaEspera='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',"
                strSQLString = strSQLString & "HoraSaida='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='S' WHERE NumChamada=" & CStr(lngNumChamada)
            ElseIf bolFiltroDesligou Then
                strSQLString = strSQLString & "Abandonada='F' WHERE NumChamada=" & CStr(lngNumChamada)
            ElseIf bolClienteDesligou Then
                strSQLString = strSQLString & "HoraSaida='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='C' WHERE NumChamada=" & CStr(lngNumChamada)
            ElseIf bolNaoAtendida Then
                strSQLString = strSQLString & "HoraSaida='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',Abandonada='P' WHERE NumChamada=" & CStr(lngNumChamada)
            ElseIf bolCallBack Then
                strSQLString = strSQLString & "HoraSaidaEspera='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',"
                strSQLString = strSQLString & "HoraSaida='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "' WHERE NumChamada=" & CStr(lngNumChamada)
            Else
                strSQLString = strSQLString & "HoraSaida='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "' WHERE NumChamada=" & CStr(lngNumChamada)
            End If
        End If

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Recovery after a server stop. Every open agent state is closed as a zero-length interval.
    ''' Each attendance still open then gets its HoraFim set to its HoraIni, and its Cti_Chamada and
    ''' Cti_Chamada_Ativa rows are closed at that same time if still open.
    ''' </summary>
    Public Sub AtualizaQuedaServidor()

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLStringFinaliza As String = ""
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        strSQLString = "UPDATE Cti_Estado_Agente "
        strSQLString &= " SET DataFim = DataIni "
        strSQLString &= " WHERE DataFim is NULL"

        Try
            conexaoODBCServ.Open()
            RSODBCSQL.CommandText = strSQLString
            RSODBCSQL.ExecuteNonQuery()
            conexaoODBCServ.Close()

            strSQLString = "SELECT NumChamada, CodAtendimento, HoraIni "
            strSQLString &= " FROM CTI_ATENDIMENTO"
            strSQLString &= "  WHERE HoraFim is NULL"

            Dim dbt As DataTable = New DataTable
            Dim dataAd As OdbcDataAdapter = New OdbcDataAdapter(strSQLString, conexaoODBCServ)
            ' Fill opens the closed connection and closes it again, leaving it closed for the
            ' per-row updates, each of which opens and closes it.
            dataAd.Fill(dbt)

            For Each dbr As DataRow In dbt.Rows

                'Finaliza ATENDIMENTO
                strSQLString = "UPDATE Cti_Atendimento SET HoraFim=HoraIni"
                ' Attendance rows are closed at their own start time, so their recorded duration
                ' is zero.
                strSQLString &= " WHERE CodAtendimento=" & dbr("CodAtendimento")
                conexaoODBCServ.Open()
                RSODBCSQL.CommandText = strSQLString
                RSODBCSQL.ExecuteNonQuery()
                conexaoODBCServ.Close()

                'Finaliza CHAMADA
                strSQLString = "UPDATE [CTI_CHAMADA] SET HoraSaida='" & CDate(dbr("HoraIni")).ToString("MM/dd/yyyy HH:mm:ss") & "'"
                ' HoraIni is written back as 'MM/dd/yyyy HH:mm:ss' text; the 'HoraSaida is NULL'
                ' condition leaves already finished calls untouched.
                strSQLString &= " WHERE NumChamada=" & dbr("NumChamada")
                strSQLString = strSQLString & " AND HoraSaida is NULL"
                conexaoODBCServ.Open()
                RSODBCSQL.CommandText = strSQLString
                RSODBCSQL.ExecuteNonQuery()
                conexaoODBCServ.Close()

                'Finaliza CHAMADA ATIVA
                strSQLString = "UPDATE [CTI_CHAMADA_ATIVA] SET HoraFim='" & CDate(dbr("HoraIni")).ToString("MM/dd/yyyy HH:mm:ss") & "'"
                strSQLString &= " WHERE NumChamada=" & dbr("NumChamada")
                strSQLString = strSQLString & " AND HoraFim is NULL"
                conexaoODBCServ.Open()
                RSODBCSQL.CommandText = strSQLString
                RSODBCSQL.ExecuteNonQuery()
                conexaoODBCServ.Close()

            Next dbr

        Catch ex As Exception
            ' Logged and swallowed: an error stops the sweep at the failing row, rows already
            ' processed stay updated, and the caller is not told.
            objLog.LogErro(ex, "clsData", "AtualizaQuedaServidor")
        End Try

    End Sub

    ''' <summary>
    ''' Marks an active call as answered (Atendida = 'S'); numbers below 1 are ignored.
    ''' </summary>
    Public Sub AtualizaAtendidaChamadaAtiva(ByVal lngNumChamada As Long)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngNumChamada < 1 Then
            Exit Sub
        End If
        strSQLString = "UPDATE Cti_Chamada_Ativa SET Atendida = 'S' WHERE NumChamada=" & lngNumChamada

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Stamps HoraFim of an active call with the local time, overwriting any earlier value; numbers
    ''' below 1 are ignored.
    ''' </summary>
    Public Sub AtualizaRegistroChamadaAtiva(ByVal lngNumChamada As Long)

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand()

        If lngNumChamada < 1 Then
            Exit Sub
        End If

        strSQLString = "UPDATE Cti_Chamada_Ativa SET HoraFim='" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "' WHERE NumChamada=" & CStr(lngNumChamada)

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

    End Sub

    ''' <summary>
    ''' Returns the RamalAtendedor of every active service as a string array, one entry per row in
    ''' the order the database returns them; NULL becomes '' and duplicates are kept. With no rows,
    ''' Array.Resize produces an empty array rather than Nothing.
    ''' </summary>
    Public Function ListaRamalAtendedor() As String()

        Dim objLog As New clsLog
        Dim objParametro As New clsParametro
        Dim lstRetornoRamal() As String = Nothing
        Dim strConexao As String = objParametro.StringConexao
        Dim conODBC As New OdbcConnection(strConexao)
        Dim ds As DataSet = New DataSet
        Dim strSQLString As String = ""
        Dim intloop As Integer

        'Carrega a leitura do registro de chamada

        strSQLString = "SELECT RamalAtendedor FROM Cti_Servico (NOLOCK) WHERE Ativo='A' "
        Dim sqlAdap As OdbcDataAdapter = New OdbcDataAdapter(strSQLString, conODBC)

        sqlAdap.Fill(ds, "Cti_Servico")
        'Adiciona lista
        Array.Resize(lstRetornoRamal, ds.Tables("Cti_Servico").Rows.Count)

        intloop = 0

        ' Each row fills the next slot, so intloop ends equal to the row count.
        For Each dsr As DataRow In ds.Tables("Cti_Servico").Rows
            lstRetornoRamal(intloop) = dsr("RamalAtendedor").ToString
            intloop = intloop + 1
        Next dsr

        Return lstRetornoRamal

    End Function

    ''' <summary>
    ''' Looks up the active service whose RamalAtendedor equals the given number as text, fills the
    ''' ByRef outputs from the first match and returns 1. Returns 0 and leaves the outputs untouched
    ''' when nothing matches. bolGravaAut is True for any nonzero IdGravaAut.
    ''' </summary>
    Public Function ConsultaServicoRamal(ByVal bytRamalFisico As Integer, ByRef strNumServico As String, ByRef lngCodServico As Integer, ByRef strDescrServico As String, ByRef bolGravaAut As Boolean) As Integer

        Dim objLog As New clsLog
        Dim objParametro As New clsParametro
        'Carrega a leitura da informação
        Dim ds As DataSet = New DataSet
        Dim intRetorno As Integer = 0
        Dim strCodServico As String = CStr(bytRamalFisico)

        If strCodServico = "" Then
            Return 0
        End If

        Dim strSQLString As String = "SELECT NumServico,CodServico,DescrServico,IdGravaAut FROM Cti_Servico (NOLOCK) WHERE Ativo='A' AND RamalAtendedor='" & strCodServico & "'"
        Dim sqlAdap As OdbcDataAdapter = New OdbcDataAdapter(strSQLString, objParametro.StringConexao)

        sqlAdap.Fill(ds)

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' Trim of a NULL DescrServico or NumServico throws, so those columns must be
                ' filled for a matching service.
                strDescrServico = Trim(ds.Tables(0).Rows(0).Item("DescrServico"))
                strNumServico = Trim(ds.Tables(0).Rows(0).Item("NumServico"))
                lngCodServico = CInt(ds.Tables(0).Rows(0).Item("CodServico"))
                bolGravaAut = CBool(ds.Tables(0).Rows(0).Item("IdGravaAut"))
                intRetorno = 1
            End If
        End If

        Return intRetorno

    End Function

    ''' <summary>
    ''' Registers an incoming call through Sp_GravaChamada, stamped with the local time, and returns
    ''' the first column of the first result row as an Integer, or 0.
    ''' </summary>
    Public Function IncluiRegistroChamada(ByVal NetworkDevice As Integer, ByVal strAssinanteExterno As String, ByVal strNumServico As String, ByVal strAbandonada As String, ByVal lngCodServico As Integer) As Integer

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim intDevice As Short = 0
        Dim intRetorno As Integer = 0

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        'Carrega a proxima iteração
        strSQLString = "EXEC Sp_GravaChamada " & CStr(intDevice) & ",'" & Now.ToString("MM/dd/yyyy HH:mm:ss") & "',?,?,?,NULL,NULL," & CStr(lngCodServico)
        ' Placeholders in order: service number, subscriber, abandonment flag; the parameters are
        ' added in that order.
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.Parameters.AddWithValue("NumServico", If(strNumServico, ""))
        RSODBCSQL.Parameters.AddWithValue("AssinanteExterno", If(strAssinanteExterno, ""))
        RSODBCSQL.Parameters.AddWithValue("Abandonada", If(strAbandonada, ""))
        conexaoODBCServ.Open()
        rsRegistro = RSODBCSQL.ExecuteReader()
        If rsRegistro.Read() Then
            If rsRegistro(0).ToString <> "" Then
                intRetorno = CInt(rsRegistro(0))
            End If
        End If
        conexaoODBCServ.Close()

        Return intRetorno

    End Function

    ''' <summary>
    ''' Stores the Xml for a call in CTI_URA only once: if a row for NumChamada already exists
    ''' nothing is written, so the first Xml is kept. Returns NumChamada either way.
    ''' </summary>
    Public Function IncluiRegistroURA(ByVal NumChamada As Integer, ByVal xml As String) As Integer

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT 1 FROM CTI_URA WHERE NumChamada=" & CStr(NumChamada)
        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        rsRegistro = RSODBCSQL.ExecuteReader()
        ' The connection is closed after the existence check to end its reader before the INSERT
        ' runs on the same command.
        If Not rsRegistro.Read() Then
            conexaoODBCServ.Close()
            strSQLString = "INSERT INTO CTI_URA(NumChamada, Xml, Hora_Inclusao) "
            strSQLString &= "VALUES(" & CStr(NumChamada) & ","
            strSQLString &= "?, GETDATE())"
            RSODBCSQL.CommandText = strSQLString
            RSODBCSQL.Parameters.AddWithValue("Xml", If(xml, ""))
            conexaoODBCServ.Open()
            RSODBCSQL.ExecuteNonQuery()
        End If
        conexaoODBCServ.Close()

        Return NumChamada

    End Function

    ''' <summary>
    ''' Writes XmlResp into the call's CTI_URA row and returns NumChamada whether or not a row was
    ''' updated.
    ''' </summary>
    Public Function AtualizaRegistroURA(ByVal NumChamada As Integer, ByVal xml As String) As Integer

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand
        strSQLString = "UPDATE CTI_URA SET  XmlResp = ?  "
        strSQLString &= "WHERE NumChamada=" & CStr(NumChamada)
        RSODBCSQL.CommandText = strSQLString
        RSODBCSQL.Parameters.AddWithValue("XmlResp", If(xml, ""))
        conexaoODBCServ.Open()
        RSODBCSQL.ExecuteNonQuery()
        conexaoODBCServ.Close()

        Return NumChamada

    End Function

    ''' <summary>
    ''' Returns the trimmed Xml of the call's CTI_URA row and passes XmlResp back through xmlResp.
    ''' With no row, the result is '' and xmlResp keeps the caller's value. Errors are logged and
    ''' the method returns what it had read so far.
    ''' </summary>
    Public Function ConsultaRegistroURA(ByVal NumChamada As Integer, Optional ByRef xmlResp As String = "") As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim strRetorno As String = ""

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT Xml,XmlResp FROM CTI_URA WHERE NumChamada=" & CStr(NumChamada)

        Try
            conexaoODBCServ.Open()
            RSODBCSQL.CommandText = strSQLString
            rsRegistro = RSODBCSQL.ExecuteReader
            If rsRegistro.Read Then
                strRetorno = rsRegistro("Xml").ToString.Trim
                xmlResp = rsRegistro("XmlResp").ToString.Trim
            End If
        Catch ex As Exception
            objLog.LogErro(ex, "clsData", "ConsultaRegistroURA")
        End Try
        conexaoODBCServ.Close()

        Return strRetorno

    End Function

    ''' <summary>
    ''' Checks whether a number gets priority in a service. Cti_Tipo_Preferencia rules match by
    ''' kind: type 1 against the first 3 or 2 characters; type 3 against the number from its third
    ''' character or the whole number; type 4 against 1-4 characters from position 3 or the first
    ''' 3-6 characters. A positive CodPrefer on the first matching row must also appear in
    ''' Cti_Prioridade_Atend for lngCodServico.
    ''' </summary>
    Public Function ConsultaTelefoneVIP(ByVal strTelefone As String, ByVal lngCodServico As Long) As Boolean

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRetorno As OdbcDataReader
        Dim strSQLString As String
        Dim bolRetorno As Boolean = False

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strTelefone = Trim(strTelefone)

        strSQLString = "SELECT * FROM Cti_Tipo_Preferencia (NOLOCK) WHERE (IdTipoNumVip=1 AND NumVip=?) OR " & _
            "(IdTipoNumVip=1 AND NumVip=?) OR (IdTipoNumVip=3 AND NumVip=?) OR " & _
            "(IdTipoNumVip=3 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?) OR " & _
            "(IdTipoNumVip=4 AND NumVip=?)"
        ' Twelve positional values for the twelve '?', in placeholder order. Example for
        ' '1133445566': '113', '11', '33445566', '1133445566', '3', '33', '334', '3344', '113',
        ' '1133', '11334', '113344'.
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 3))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 2))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Mid(strTelefone, 3))
        RSODBCSQL.Parameters.AddWithValue("NumVip", strTelefone)
        RSODBCSQL.Parameters.AddWithValue("NumVip", Mid(strTelefone, 3, 1))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Mid(strTelefone, 3, 2))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Mid(strTelefone, 3, 3))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Mid(strTelefone, 3, 4))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 3))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 4))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 5))
        RSODBCSQL.Parameters.AddWithValue("NumVip", Left(strTelefone, 6))

        RSODBCSQL.CommandText = strSQLString
        conexaoODBCServ.Open()
        'verifica na tabela de exceção de prioridade já existe o número
        rsRetorno = RSODBCSQL.ExecuteReader()
        ' Only the first row returned is examined; when several rules match, the deciding one
        ' depends on the database's row order.
        If rsRetorno.Read() Then
            If rsRetorno("CodPrefer").ToString <> "" Then
                If rsRetorno("CodPrefer") > 0 Then
                    strSQLString = "SELECT * FROM Cti_Prioridade_Atend WHERE CodServico=" & CStr(lngCodServico) & " AND " & _
                    "CodPrefer=" & rsRetorno("CodPrefer")
                    conexaoODBCServ.Close()
                    RSODBCSQL.CommandText = strSQLString
                    ' The twelve NumVip parameters are cleared because the second query has no
                    ' placeholders.
                    RSODBCSQL.Parameters.Clear()
                    conexaoODBCServ.Open()
                    rsRetorno = RSODBCSQL.ExecuteReader()
                    If rsRetorno.Read() Then
                        bolRetorno = True
                    End If
                End If
            End If
        End If
        conexaoODBCServ.Close()

        Return bolRetorno

    End Function

    ''' <summary>
    ''' Returns the trimmed Apelido of the agent recorded as CodSuperv of group Grupo, or '' when
    ''' the group has no such agent or does not exist.
    ''' </summary>
    Public Function ConsultaSupervisorGrupo(ByVal Grupo As Integer) As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String
        Dim strAux As String = ""

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT     a.CodSuperv, b.Apelido FROM  CTI_GRUPO AS a INNER JOIN CTI_AGENTES AS b ON a.CodSuperv = b.CodAgente "
        strSQLString = strSQLString & "Where a.CodGrupo = " & Grupo

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        rsRegistro = RSODBCSQL.ExecuteReader()
        If rsRegistro.Read Then
            strAux = Trim(rsRegistro("Apelido"))
        End If
        conexaoODBCServ.Close()

        Return strAux
    End Function


    ''' <summary>
    ''' Tells whether CodAgente supervises at least one group. The Boolean is assigned to a String
    ''' function, so callers receive the text 'True' or 'False'.
    ''' </summary>
    Public Function E_SupervisorGrupo(ByVal CodAgente As Integer) As String

        Dim objParametro As New clsParametro
        Dim objLog As New clsLog
        Dim conexaoODBCServ As OdbcConnection
        Dim RSODBCSQL As OdbcCommand
        Dim rsRegistro As OdbcDataReader
        Dim strSQLString As String

        conexaoODBCServ = New OdbcConnection(objParametro.StringConexao)
        RSODBCSQL = conexaoODBCServ.CreateCommand

        strSQLString = "SELECT   CodSuperv FROM  CTI_GRUPO "
        strSQLString = strSQLString & "Where CodSuperv = " & CodAgente

        conexaoODBCServ.Open()
        RSODBCSQL.CommandText = strSQLString
        rsRegistro = RSODBCSQL.ExecuteReader()
        If rsRegistro.Read Then
            E_SupervisorGrupo = True
        Else
            E_SupervisorGrupo = False
        End If
        conexaoODBCServ.Close()

    End Function

End Class
