' Performs SQL Server data access for receiving-type integration records. The SQL text comes from
' TipoRecebimentoIntegracaoDALSQL and runs on the connection held by BancoDeDados. Query methods
' bind the receiving-type code as @CdTipoRecebimento and return a reader or a scalar. Insert,
' update and delete get a prepared command from a private factory, fill its parameters from the
' business object or the key, and execute it. No method opens or closes the connection, so callers
' must pass one that is already open. SqlException is always turned into ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor

Public Class TipoRecebimentoIntegracaoDALSqlServer
    Implements ITipoRecebimentoIntegracaoDAL

    ''' <summary>
    ''' The SQL text is chosen from the code, and the reader is returned still open. The caller must
    ''' read and close it, because while it is open the same connection can't run another command
    ''' unless multiple active result sets are enabled.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdTipoRecebimento As Byte = Nothing) As Common.DbDataReader Implements ITipoRecebimentoIntegracaoDAL._consultar
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._consultarSQLSelect(CdTipoRecebimento)

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' For a Byte, 0 equals Nothing, so a code of 0 binds no parameter at all. Any code from 1
        ' to 255 is bound as an Int.
        If CdTipoRecebimento <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            Return comando.ExecuteReader

        Catch ex As SqlClient.SqlException
            ' The SqlException is wrapped with text that MergeSqlEParametro builds from the
            ' command and the error, and it is kept as the inner exception. Other exceptions are
            ' rethrown.
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This follows the same flow as _consultar, with the same open-reader duty for the caller, and
    ''' gets its SQL from the single-record select.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As Common.DbDataReader Implements ITipoRecebimentoIntegracaoDAL._obter
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._obterSQLSelect(CdTipoRecebimento)

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' A code of 0 again binds no parameter, as in _consultar.
        If CdTipoRecebimento <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            Return comando.ExecuteReader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with its four parameters declared, then gives each one either a
    ''' value or DBNull before executing. Every branch assigns a value, so no declared parameter is
    ''' sent without one.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO) Implements ITipoRecebimentoIntegracaoDAL._incluir
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)
        With TipoRecebimentoIntegracaoBO
            If Not IsDBNull(.CdOperadora) Then
                comando.Parameters("@Cd_Operadora").Value = .CdOperadora
            Else
                comando.Parameters("@Cd_Operadora").Value = Convert.DBNull
            End If
            ' The code is tested as a Boolean, so any nonzero value is bound as it is and 0 is
            ' stored as NULL. For example, code 3 is sent as 3, and code 0 is sent as DBNull.
            If .CdTipoRecebimento Then
                comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdTipoRecebimentoIntegracao) Then
                comando.Parameters("@Cd_TipoRecebimentoIntegracao").Value = .CdTipoRecebimentoIntegracao
            Else
                comando.Parameters("@Cd_TipoRecebimentoIntegracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count is ignored, so the insert counts as done whenever the server
            ' raises no error.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the update command with the same four parameters and the same NULL rules as _incluir.
    ''' Which row changes is decided by the update SQL text.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO) Implements ITipoRecebimentoIntegracaoDAL._alterar
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)
        With TipoRecebimentoIntegracaoBO
            If Not IsDBNull(.CdOperadora) Then
                comando.Parameters("@Cd_Operadora").Value = .CdOperadora
            Else
                comando.Parameters("@Cd_Operadora").Value = Convert.DBNull
            End If
            ' As in the insert, a code of 0 is written as NULL.
            If .CdTipoRecebimento Then
                comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.CdTipoRecebimentoIntegracao) Then
                comando.Parameters("@Cd_TipoRecebimentoIntegracao").Value = .CdTipoRecebimentoIntegracao
            Else
                comando.Parameters("@Cd_TipoRecebimentoIntegracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count is ignored here too, so an update that matches no row still
            ' returns normally.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the query methods, this always binds the key, including 0. The affected-row count is
    ''' ignored, so deleting a code that isn't there raises no error.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) Implements ITipoRecebimentoIntegracaoDAL._excluir
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdTipoRecebimento)
        ' The factory only declares the parameter, so the value must be set here before execution.
        comando.Parameters("@Cd_TipoRecebimento").Value = CdTipoRecebimento
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As Boolean Implements ITipoRecebimentoIntegracaoDAL._existe
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._existeSQLSelect(CdTipoRecebimento)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim result As String
        ' A code of 0 leaves @CdTipoRecebimento unbound, as in the other queries.
        If CdTipoRecebimento <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        Try
            ' With no row, ExecuteScalar gives Nothing. VB compares Nothing as equal to
            ' String.Empty, so the method returns False. A row whose value is an empty string also
            ' counts as absent.
            ' A row whose value is NULL still counts as present.
            Dim valor As Object = comando.ExecuteScalar
            If IsDBNull(valor) Then
                Return True
            End If
            result = valor
            If result <> String.Empty Then
                Return True
            End If
            Return False

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted to Integer on return. A missing row (Nothing) converts to 0, while a
    ''' NULL value fails the conversion.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoRecebimentoIntegracaoDAL._consultarIdentificador
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._consultarSQLSelectIdentificador()
        Dim command As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return command.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(command.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimento As Byte) As Integer Implements ITipoRecebimentoIntegracaoDAL._obterNoCheckSum
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._obterNoCheckSumSQLSelect(CdTipoRecebimento)

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdTipoRecebimento <> Nothing Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' A NULL scalar is returned as 0. Otherwise the query runs a second time and that
            ' second result is converted to Integer, so the command reaches the server twice.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If

            Return comando.ExecuteScalar

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with their types, sizes and source column names but no
    ''' values; _incluir fills in the values before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._consultarSQLInsert

        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Operadora", SqlDbType.Int, 10, "Cd_Operadora")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoRecebimentoIntegracao", SqlDbType.Int, 10, "Cd_TipoRecebimentoIntegracao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert factory, so _alterar can fill them with the
    ''' same code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._consultarSQLUpdate

        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Operadora", SqlDbType.Int, 10, "Cd_Operadora")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoRecebimentoIntegracao", SqlDbType.Int, 10, "Cd_TipoRecebimentoIntegracao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando

    End Function

    ''' <summary>
    ''' Declares only the key parameter. _excluir sets its value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoRecebimento As Byte) As System.Data.Common.DbCommand
        Dim sql As String
        sql = TipoRecebimentoIntegracaoDALSQL._consultarSQLDelete

        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        Return comando
    End Function


End Class
