' Reads and writes parameter rows keyed by a CFOP code and a user-person code on SQL Server, each
' row also holding an account identification text and a sync flag. SQL text comes from
' ParametroSpedPisCofinsCfopDALSQL; this class binds parameters and runs the commands on the
' connection held by BancoDeDados. Query methods give the same filter values to the SQL builder
' and to their own binding, which skips 0 and empty values, so the two sides must agree on which
' placeholders appear. Any SqlException is rethrown as ExecuteSqlException, whose message merges
' the command text with its parameter values.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class ParametroSpedPisCofinsCfopDALSqlServer
    Implements IParametroSpedPisCofinsCfopDAL
#Region "DAL Cast"
    ''' <summary>
    ''' Returns an open reader over the rows that match the optional filters, where 0 or an empty
    ''' string means the filter is not used. The caller owns the reader and must close it. Each
    ''' placeholder that the built text contains must have a matching parameter added below.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCfop As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional DsIdentificacaoContaContabil As String = "") As Common.DbDataReader Implements IParametroSpedPisCofinsCfopDAL._consultar
        Dim SQLSelect As String = ParametroSpedPisCofinsCfopDALSQL._consultarSQLSelect(CdCfop, CdPessoaUsuaria, DsIdentificacaoContaContabil)
        Dim ComandoSQL As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)

        ' An Integer compared with Nothing is compared with 0. So CdCfop = 0 adds no parameter:
        ' with CdCfop 0 and CdPessoaUsuaria 7, only @CdPessoaUsuaria is bound.
        If CdCfop <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' In VB a Nothing string compares equal to String.Empty, so both Nothing and "" skip this
        ' filter. The VarChar parameter is given no size, so its size follows the value.
        If DsIdentificacaoContaContabil <> String.Empty Then
            With ComandoSQL
                .Parameters.Add("@DsIdentificacaoContaContabil", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoContaContabil").Value = DsIdentificacaoContaContabil
            End With
        End If

        ' Only SQL errors are rewrapped; other exceptions leave through the second Catch.
        Try
            Return ComandoSQL.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same binding rule as _consultar, limited to the two key fields. The ByRef arguments
    ''' are only read, never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IParametroSpedPisCofinsCfopDAL._obter
        Dim SQLSelect As String = ParametroSpedPisCofinsCfopDALSQL._obterSQLSelect(CdCfop, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        If CdCfop <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return ComandoSQL.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the insert command with its fixed parameter set, then fills every parameter from the
    ''' business object. A field of 0 or empty text is written as NULL instead of its own value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO) Implements IParametroSpedPisCofinsCfopDAL._incluir
        Dim ComandoSQL As Common.DbCommand
        ComandoSQL = _consultarComandoIncluir(BDados.Conexao)
        With ParametroSpedPisCofinsCfopBO
            ' Example: a business object with CdCfop 0 stores NULL in Cd_Cfop, not 0.
            If .CdCfop <> Nothing Then
                ComandoSQL.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                ComandoSQL.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                ComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsIdentificacaoContaContabil <> String.Empty Then
                ComandoSQL.Parameters("@Ds_IdentificacaoContaContabil").Value = .DsIdentificacaoContaContabil
            Else
                ComandoSQL.Parameters("@Ds_IdentificacaoContaContabil").Value = Convert.DBNull
            End If
            ' The sync flag is passed through as it is, and NULL is written only when it already
            ' holds DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                ComandoSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors _incluir field by field, using the update text instead of the insert text. A field
    ''' added to one method needs the same mapping in the other, and key values of 0 are sent as
    ''' NULL here as well.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO) Implements IParametroSpedPisCofinsCfopDAL._alterar
        Dim ComandoSQL As Common.DbCommand
        ComandoSQL = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroSpedPisCofinsCfopBO
            If .CdCfop <> Nothing Then
                ComandoSQL.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                ComandoSQL.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                ComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsIdentificacaoContaContabil <> String.Empty Then
                ComandoSQL.Parameters("@Ds_IdentificacaoContaContabil").Value = .DsIdentificacaoContaContabil
            Else
                ComandoSQL.Parameters("@Ds_IdentificacaoContaContabil").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                ComandoSQL.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSQL.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Unlike insert and update, both keys are bound with no 0 check. A 0 key is therefore sent as
    ''' the number 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) Implements IParametroSpedPisCofinsCfopDAL._excluir
        Dim ComandoSQL As Common.DbCommand
        ComandoSQL = _consultarComandoExcluir(BDados.Conexao, CdCfop, CdPessoaUsuaria)
        With ComandoSQL
            .Parameters("@Cd_Cfop").Value = CdCfop
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            ComandoSQL.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the keys by the same skip-on-0 rule as _obter, then returns whether the query yields a
    ''' value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroSpedPisCofinsCfopDAL._existe
        Dim SQLSelect As String = ParametroSpedPisCofinsCfopDALSQL._existeSQLSelect(CdCfop, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        If CdCfop <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim DBValor As String
        Try
            DBValor = ComandoSQL.ExecuteScalar
            ' The scalar is converted to a String. When no row comes back, ExecuteScalar gives
            ' Nothing, which VB treats as equal to String.Empty, so the result is False. Any value
            ' with non-empty text gives True.
            If DBValor <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the scalar of the identifier query converted to Integer. An empty result (Nothing)
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroSpedPisCofinsCfopDAL._consultarIdentificador
        Dim SQLSelect As String = ParametroSpedPisCofinsCfopDALSQL._consultarSQLSelectIdentificador()
        Dim ComandoSQL As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        Try
            Return ComandoSQL.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Binds the keys by the same skip-on-0 rule as _obter and returns the query's single value as
    ''' an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroSpedPisCofinsCfopDAL._obterNoCheckSum
        Dim SQLSelect As String = ParametroSpedPisCofinsCfopDALSQL._obterNoCheckSumSQLSelect(CdCfop, CdPessoaUsuaria)
        Dim ComandoSQL As New SqlClient.SqlCommand(SQLSelect, BDados.Conexao)
        If CdCfop <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With ComandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The query is executed once to test for DBNull and, when it is not null, executed
            ' again to produce the returned value. A NULL result gives 0, and no row at all
            ' (Nothing) also converts to 0.
            If IsDBNull(ComandoSQL.ExecuteScalar()) Then
                Return 0
            Else
                Return ComandoSQL.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoSQL, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Comandos"
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLInsert As String = ParametroSpedPisCofinsCfopDALSQL._consultarSQLInsert
        Dim cmd As New SqlClient.SqlCommand(SQLInsert, conexao)
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabil", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmd
    End Function
    ''' <summary>
    ''' Carries the same four parameters as the insert command, so the update text may refer to any
    ''' of them. _alterar assigns every value before execution.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQLUpdate As String = ParametroSpedPisCofinsCfopDALSQL._consultarSQLUpdate
        Dim cmd As New SqlClient.SqlCommand(SQLUpdate, conexao)
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_IdentificacaoContaContabil", SqlDbType.VarChar, 30, "Ds_IdentificacaoContaContabil")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmd
    End Function
    ''' <summary>
    ''' Creates only the two key parameters, with no values. The CdCfop and CdPessoaUsuaria
    ''' arguments are not read here, and _excluir sets both values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim SQLDelete As String = ParametroSpedPisCofinsCfopDALSQL._consultarSQLDelete
        Dim cmd As New SqlClient.SqlCommand(SQLDelete, conexao)
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function
#End Region
End Class
