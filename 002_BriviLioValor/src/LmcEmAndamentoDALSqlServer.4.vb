' Reads and deletes SQL Server rows of in-progress LMC records, keyed by user person code, product
' code and LMC date. Each method builds a SqlCommand on the open connection held by BancoDeDados,
' binds the keys and runs it. Any SqlException is rethrown as ExecuteSqlException, with the
' command text and parameter values merged into the message.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

Partial Public Class LmcEmAndamentoDALSqlServer
    Implements ILmcEmAndamentoDAL

#Region "Excluir"

    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) _
                         Implements ILmcEmAndamentoDAL._excluir
        ' The returned command must already declare @Cd_PessoaUsuaria, @Cd_Produto and @Dt_Lmc,
        ' because setting a parameter by a name the collection lacks throws.
        Dim DbCmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, DtLmc)

        With DbCmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Produto").Value = CdProduto
            .Parameters("@Dt_Lmc").Value = DtLmc

            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbCmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

#End Region

#Region "Existe"

    Private Function _existe(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As Boolean _
                              Implements ILmcEmAndamentoDAL._existe

        Dim StrSql As String = LmcEmAndamentoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)
        Dim DbCmd As New SqlCommand(StrSql, BDados.Conexao)

        ' A zero code or Date.MinValue counts as "no filter", so its parameter is left out. The
        ' SQL built from the same arguments must reference only the placeholders bound here. For
        ' example, CdProduto = 0 adds no @CdProduto.
        If CdPessoaUsuaria <> 0 Then _
        DbCmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdProduto <> 0 Then _
        DbCmd.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        If DtLmc <> Date.MinValue Then _
        DbCmd.Parameters.Add("@DtLmc", SqlDbType.DateTime).Value = DtLmc

        Try
            ' ExecuteScalar yields the first column of the first row. With no row it returns
            ' Nothing, which VB compares equal to String.Empty, so the result is False. Any
            ' non-empty value gives True.
            Dim Retorno As String = DbCmd.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "ConsultarIdentificadores"

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) _
                                             As Integer Implements ILmcEmAndamentoDAL._consultarIdentificador
        ' The identifier query takes no parameters, so nothing is bound before execution.
        Dim StrSql As String = LmcEmAndamentoDALSQL._consultarSQLSelectIdentificador()
        Dim DbCmd As New SqlCommand(StrSql, BDados.Conexao)

        Try
            ' If the query returns no row, CType turns Nothing into 0.
            Return CType(DbCmd.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "ObterNoCheckSum"

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                       ByRef CdPessoaUsuaria As Int32, _
                                         ByRef CdProduto As Int32, _
                                          ByRef DtLmc As Date) _
                                           As Integer Implements ILmcEmAndamentoDAL._obterNoCheckSum
        Dim StrSql As String = LmcEmAndamentoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)
        Dim DbCmd As New SqlCommand(StrSql, BDados.Conexao)

        ' The same optional-filter rule as in _existe applies: zero codes and Date.MinValue are
        ' not bound.
        If CdPessoaUsuaria <> 0 Then _
        DbCmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdProduto <> 0 Then _
        DbCmd.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        If DtLmc <> Date.MinValue Then _
        DbCmd.Parameters.Add("@DtLmc", SqlDbType.DateTime).Value = DtLmc

        Try
            ' The query runs twice, once to test for a NULL result and once to return the value. A
            ' NULL, or no row at all, ends as 0.
            If IsDBNull(DbCmd.ExecuteScalar()) Then
                Return 0
            Else
                Return DbCmd.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

End Class
