' Runs the upkeep SQL for the parameter table and the database layout on SQL Server: counters and
' checksums in the parameter table, the system version number, the column, triggers and structure
' changes, and key and trigger lookups. Every method takes its command text from ParametroDALSQL,
' or from a caller or a command helper, and runs it on BDados.Conexao. Each method then runs one
' ExecuteNonQuery, ExecuteScalar or ExecuteReader. A SqlException comes back as
' ExecuteSqlException, with the original as the inner exception and a message that
' Conversor.ParaString.MergeSqlEParametro builds from the command and the error. Any other
' exception is thrown again unchanged. None of these methods opens, closes or commits anything, so
' the caller decides the connection state and the order of the calls.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class ParametroDALSqlServer

    Implements IParametroDAL

    Private Sub _atualizarUltimaAtualizacaoNaTabelaParamtro(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) Implements IParametroDAL._atualizarUltimaAtualizacaoNaTabelaParamtro

        Dim Sql As String = ParametroDALSQL.ComandoAtualizarUltimaAtualizacaoNaTabelaParamtroSQL()
        ' The command is bound to the caller's connection, which must already be open. On a closed
        ' connection ExecuteNonQuery raises InvalidOperationException, which is not a SqlException
        ' and so leaves through the general Catch unwrapped.
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            ' The name must match the placeholder in the builder's text exactly. Because the type
            ' is Int, a value such as 42 is sent as a SQL int and not pasted into the text.
            .Parameters.Add("@NoUltimaAtualizacao", SqlDbType.Int)
            .Parameters("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
            End With

        Try
            ' The affected-row count is discarded, so an update that matches no row still returns
            ' normally and the caller can't tell it apart from one that changed a row.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' The wrapped exception keeps the SqlException as InnerException, so its number and
            ' server message are still there for handlers that look one level down.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            ' Only non-SQL failures reach here, for example a closed connection or a parameter
            ' name the command text doesn't use.
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the method above, with the value bound under the same parameter name but
    ''' sent through a different command text.
    ''' </summary>
    Private Sub _atualizarUltimaAtualizacaoRecebidaNaTabelaParamtro(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) Implements IParametroDAL._atualizarUltimaAtualizacaoRecebidaNaTabelaParamtro

        Dim Sql As String = ParametroDALSQL.ComandoAtualizarUltimaAtualizacaoRecebidaNaTabelaParamtroSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NoUltimaAtualizacao", SqlDbType.Int)
            .Parameters("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
            End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _atualizarUltimaAtualizacaoEnviadaNaTabelaParamtro(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) Implements IParametroDAL._atualizarUltimaAtualizacaoEnviadaNaTabelaParamtro

        Dim Sql As String = ParametroDALSQL.ComandoAtualizarUltimaAtualizacaoEnviadaNaTabelaParamtroSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NoUltimaAtualizacao", SqlDbType.Int)
            .Parameters("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
            End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _atualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtro(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) Implements IParametroDAL._atualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtro

        Dim Sql As String = ParametroDALSQL.ComandoAtualizarUltimaExclusaoLidaServidorProcessadaLocalNaTabelaParamtroSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NoUltimaAtualizacao", SqlDbType.Int)
            .Parameters("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
            End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same single-parameter update, using the last of this group's five command builders.
    ''' </summary>
    Private Sub _atualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtro(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) Implements IParametroDAL._atualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtro

        Dim Sql As String = ParametroDALSQL.ComandoAtualizarUltimaExclusaoLidaLocalProcessadaServidorNaTabelaParamtroSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NoUltimaAtualizacao", SqlDbType.Int)
            .Parameters("@NoUltimaAtualizacao").Value = NoUltimaAtualizacao
            End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The command arrives fully built from _obterComandoCheckSumDeRegistroPAF for this connection,
    ''' so any parameters or text changes belong in that helper.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef Parametro As ParametroBO) Implements IParametroDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        Try
            ' As with the counter updates, the row count is ignored.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' Cmd is typed as DbCommand here, so MergeSqlEParametro receives the general command
            ' type rather than a SqlCommand.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Like the record checksum update, but the command comes from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF and the method takes no business object.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IParametroDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation here means the query's single value must be zero. A result of 0 returns True, and
    ''' a result such as 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IParametroDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = ParametroDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        ' Ret starts False, so only the zero result flips it and every other result keeps the
        ' failure answer.
        Dim Ret As Boolean = False

        Try
            ' ExecuteScalar returns Object, so this is a late-bound comparison of that value with
            ' 0, done inside the Try so that SQL errors are wrapped.
            If Cmd.ExecuteScalar() = 0 Then
                Ret = True
            End If

            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the table check. Ret has no initial value, but a Boolean defaults to False, so
    ''' a non-zero result again returns False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef Parametro As ParametroBO) As Boolean Implements IParametroDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = ParametroDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Dim Ret As Boolean

        Try
            ' For example, 0 gives True, and 1 or any other count gives False.
            If Cmd.ExecuteScalar() = 0 Then
                Ret = True
            End If

            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single value and returns it as the stored system version number.
    ''' </summary>
    Private Function _obterNoVersaoDoSistemaNoBanco(ByRef BDados As BancoDeDados) As Integer Implements IParametroDAL._obterNoVersaoDoSistemaNoBanco

        Dim Sql As String = ParametroDALSQL._ObterComandoNoVersaoDoSistemaNoBancoSql
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)
        Dim NoVersaoDoSistema As Integer

        Try
            ' The Object from ExecuteScalar is converted implicitly to Integer, so a stored 1356
            ' comes back as 1356. A value that can't convert raises an exception through the
            ' general Catch.
            NoVersaoDoSistema = Cmd.ExecuteScalar()

            Return NoVersaoDoSistema
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The table name goes into the builder that makes the SQL text; it is not a bound parameter,
    ''' so each table gets its own statement text.
    ''' </summary>
    Private Sub _verificaSeNaoExistirCampoIcSincronizadoCria(ByRef BDados As BancoDeDados, ByVal NmTabela As String) Implements IParametroDAL._verificaSeNaoExistirCampoIcSincronizadoCria

        Dim Sql As String = ParametroDALSQL._verificaSeNaoExistirCampoIcSincronizadoCriaSQL(NmTabela)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            ' No result is read back; success is only the absence of an exception.
            Cmd.ExecuteNonQuery
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _obterRelacaoDosCamposQueSaoChavePrimariaDaTabela(ByRef BDados As BancoDeDados, ByVal NmTabela As String) As System.Data.Common.DbDataReader Implements IParametroDAL._obterRelacaoDosCamposQueSaoChavePrimariaDaTabela
        Dim Sql As String = ParametroDALSQL._obterRelacaoDosCamposQueSaoChavePrimariaDaTabelaSQL(NmTabela)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NmTabela", SqlDbType.VarChar)
            .Parameters("@NmTabela").Value = NmTabela
        End With

        Try
            Dim drRet As SqlDataReader
            ' The reader is returned open and the caller owns it. Until it is closed, a connection
            ' without multiple active result sets can't run another command, so the other methods
            ' here would fail on BDados.Conexao.
            drRet = Cmd.ExecuteReader
            ' Errors raised later while the caller reads rows happen outside this Try and are not
            ' turned into ExecuteSqlException.
            Return drRet
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader over the builder's query, with the same ownership rule: the caller
    ''' must close it before reusing the connection.
    ''' </summary>
    Private Function _obterTabelasQuePossuiChavePrimaria(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IParametroDAL._obterTabelasQuePossuiChavePrimaria
        Dim Sql As String = ParametroDALSQL._obterTabelasQuePossuiChavePrimariaSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Dim drRet As SqlDataReader
            drRet = Cmd.ExecuteReader
            Return drRet
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The trigger text is made from NmTabela and DsCampoChavesDaTabela, so the column text passed
    ''' in must fit how _criarTriggerInclusaoEAlteracaoSQL inserts it.
    ''' </summary>
    Private Sub _criarTriggerInclusaoEAlteracao(ByRef BDados As BancoDeDados, ByVal NmTabela As String, ByVal DsCampoChavesDaTabela As String) Implements IParametroDAL._criarTriggerInclusaoEAlteracao
        Dim Sql As String = ParametroDALSQL._criarTriggerInclusaoEAlteracaoSQL(NmTabela, DsCampoChavesDaTabela)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            ' A failure while the server compiles the trigger arrives as a SqlException and is
            ' wrapped like any other SQL error.
            Cmd.ExecuteNonQuery
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Creates the exclusion trigger from the table name and NmTabelaColunaPK. Both are plain
    ''' strings and become part of the SQL text.
    ''' </summary>
    Private Sub _criarTriggerExclusao(ByRef BDados As BancoDeDados, ByVal NmTabela As String, ByVal NmTabelaColunaPK As String) Implements IParametroDAL._criarTriggerExclusao
        Dim Sql As String = ParametroDALSQL._criarTriggerExclusaoSQL(NmTabela, NmTabelaColunaPK)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader, which the caller must read and close before running any further
    ''' command on this connection.
    ''' </summary>
    Private Function _obterTabelaQuePossuiTrigger(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IParametroDAL._obterTabelaQuePossuiTrigger
        Dim Sql As String = ParametroDALSQL._obterTabelaQuePossuiTriggerSQL()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Dim drRet As SqlDataReader
            drRet = Cmd.ExecuteReader
            Return drRet
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the drop text for one table, which _excluirTriggerDaTabelaSQL makes from NmTabela.
    ''' </summary>
    Private Sub _excluirTriggerDaTabela(ByRef BDados As BancoDeDados, ByVal NmTabela As String) Implements IParametroDAL._excluirTriggerDaTabela
        Dim Sql As String = ParametroDALSQL._excluirTriggerDaTabelaSQL(NmTabela)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The SQL is fixed and has no parameters, so each call runs the same statement.
    ''' </summary>
    Private Sub _criarTCancelarNotaSaida(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTCancelarNotaSaida
        Dim Sql As String = ParametroDALSQL._criarTCancelarNotaSaidaSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fixed text with no parameters, run once as a non-query; the next four methods differ only in
    ''' which ParametroDALSQL member supplies the statement.
    ''' </summary>
    Private Sub _criarTriggerNotaSaidaIntegracao(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerNotaSaidaIntegracao
        Dim Sql As String = ParametroDALSQL._criarTriggerNotaSaidaIntegracaoSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed-text pattern, using the cancellation trigger statement.
    ''' </summary>
    Private Sub _criarTriggerNotaSaidaCancelamentoIntegracao(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerNotaSaidaCancelamentoIntegracao
        Dim Sql As String = ParametroDALSQL._criarTriggerNotaSaidaCancelamentoIntegracaoSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed-text pattern, using the inutilization statement.
    ''' </summary>
    Private Sub _criarTriggerNotaSaidaInutilizacaoIntegracao(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerNotaSaidaInutilizacaoIntegracao
        Dim Sql As String = ParametroDALSQL._criarTriggerNotaSaidaInutilizacaoIntegracaoSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed-text pattern, using the Sangria statement.
    ''' </summary>
    Private Sub _criarTriggerSangriaIntegracao(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerSangriaIntegracao
        Dim Sql As String = ParametroDALSQL._criarTriggerSangriaIntegracaoSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed-text pattern, using the Recebimento statement.
    ''' </summary>
    Private Sub _criarTriggerRecebimentoIntegracao(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerRecebimentoIntegracao
        Dim Sql As String = ParametroDALSQL._criarTriggerRecebimentoIntegracaoSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fixed-text pattern, using the PrecoFidelidade statement.
    ''' </summary>
    Private Sub _criarTriggerPrecoFidelidade(ByRef BDados As BancoDeDados) Implements IParametroDAL._criarTriggerPrecoFidelidade
        Dim Sql As String = ParametroDALSQL._criarTriggerPrecoFidelidadeSQL
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs whatever text the caller passes, as is, with no parameters and no ParametroDALSQL
    ''' builder. If it fails, the text is available to MergeSqlEParametro through Cmd.
    ''' </summary>
    Private Sub _executaQueryTarefaBD(ByRef BDados As BancoDeDados, ByVal Sql As String) Implements IParametroDAL._executaQueryTarefaBD
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _AtualizarNoVersaoDoSistemaNoBanco(ByRef BDados As BancoDeDados, ByVal NoVersaoDoSistema As Integer) Implements IParametroDAL._AtualizarNoVersaoDoSistemaNoBanco

        Dim Sql As String = ParametroDALSQL._ObterComandoAtualizarNoVersaoDoSistemaNoBancoSql
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        With Cmd
            .Parameters.Add("@NoVersaoDoSistema", SqlDbType.Int)
            .Parameters("@NoVersaoDoSistema").Value = NoVersaoDoSistema
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the structure change as a single statement and does not store a version number.
    ''' Recording the version is left to a separate call to _AtualizarNoVersaoDoSistemaNoBanco, in
    ''' whatever order the caller chooses.
    ''' </summary>
    Private Sub _AtualizarEstruturaDoBancoParaVersao1356(ByRef BDados As BancoDeDados) Implements IParametroDAL._AtualizarEstruturaDoBancoParaVersao1356

        Dim Sql As String = ParametroDALSQL._ObterComandoAtualizarEstruturaDoBancoParaVersao1355Sql()
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            ' The whole batch runs in one call; if the server stops partway, the resulting
            ' SqlException is wrapped like the others.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
