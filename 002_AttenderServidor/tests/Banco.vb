Imports System.Data.Odbc

''' <summary>
''' Test helper: points the server's settings (the INI beside the test runner) at the database
''' started by scripts/db.sh, through the SQL Server stand-in, and runs a test's own SQL there.
''' </summary>
Friend Module Banco
    Private preparado As Boolean

    Public Sub Prepara()
        If preparado Then Exit Sub
        preparado = True
        Dim parametro As New clsParametro
        parametro.DriverSQL = "{MariaDB Unicode}"
        parametro.ServidorSQL = "127.0.0.1;Port=14330"
        parametro.BancoSQL = "attender"
        parametro.UsuarioSQL = "attender"
        parametro.SenhaSQL = "ctiadmin"
    End Sub

    Public Function Executa(ByVal sql As String) As Object
        Prepara()
        Using conexao As New OdbcConnection(New clsParametro().StringConexao)
            conexao.Open()
            Using comando As New OdbcCommand(sql, conexao)
                Return comando.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Counts a licence for agent positions: the step a test takes to get behind the licence.</summary>
    Public Sub LicencaDeTeste(ByVal posicoes As Integer)
        Executa("UPDATE sac_empresa_modulo SET NumLicenca=" & posicoes & " WHERE CdSistema=2 AND CdModulo=3")
    End Sub
End Module
