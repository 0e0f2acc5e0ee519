' Reads and writes a user's boleto parameter rows in SQL Server. Each operation gets its SQL text
' from ParametroBoletoDALSQL and runs it on the connection held by the BancoDeDados object passed
' in. Lookups add typed parameters only for non-zero keys, so zero means "no value". Insert and
' update use private builders that declare every parameter, then copy in the business object's
' fields, sending zero as database NULL. Any SqlException is wrapped in ExecuteSqlException and
' other errors are rethrown. No connection is opened or closed here, so the caller must open it
' first and owns it.
Imports BriviLio.Valor.Comum.Conversor

Public Class ParametroBoletoDALSqlServer
    Implements IParametroBoletoDAL


#Region " Métodos de Consulta "
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoRecebimentoBaixaBoleto As Integer = 0) As Common.DbDataReader Implements IParametroBoletoDAL._consultar
        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroBoletoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoRecebimentoBaixaBoleto), BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimentoBaixaBoleto <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimentoBaixaBoleto", SqlDbType.Int)
                .Parameters("@CdTipoRecebimentoBaixaBoleto").Value = CdTipoRecebimentoBaixaBoleto
            End With
        End If

        Try
            ' The caller owns the returned reader and must close it. While it is open, the
            ' connection cannot run another command unless it allows multiple active result sets.
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' Attaches the command's SQL and parameter values to the error message for diagnosis,
            ' keeping the original exception as the inner one.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Lookup by user key. A zero key adds no parameter, so what runs then depends only on how the
    ''' builder handles zero.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IParametroBoletoDAL._obter

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroBoletoDALSQL._obterSQLSelect(CdPessoaUsuaria), BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function
#End Region

#Region " Métodos Insert/Update/Delete "

    ''' <summary>
    ''' Fields are written by name into the parameters declared in _consultarComandoIncluir. The
    ''' names here must match those exactly, or the indexer lookup fails.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroBoletoBO As ParametroBoletoBO) Implements IParametroBoletoDAL._incluir

        ' Define o comando de inserção
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroBoletoBO
            ' Zero is stored as NULL rather than 0. For example, a CdPessoaUsuaria of 0 writes
            ' NULL and 15 writes 15.
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoRecebimentoBaixaBoleto <> 0 Then cmd.Parameters("@Cd_TipoRecebimentoBaixaBoleto").Value = .CdTipoRecebimentoBaixaBoleto Else cmd.Parameters("@Cd_TipoRecebimentoBaixaBoleto").Value = Convert.DBNull
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same mapping as _incluir, so a zero field is sent as NULL rather than skipped.
    ''' Which row changes is decided by the update text from the builder.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroBoletoBO As ParametroBoletoBO) Implements IParametroBoletoDAL._alterar

        ' Define o comando de alteração
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroBoletoBO
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoRecebimentoBaixaBoleto <> 0 Then cmd.Parameters("@Cd_TipoRecebimentoBaixaBoleto").Value = .CdTipoRecebimentoBaixaBoleto Else cmd.Parameters("@Cd_TipoRecebimentoBaixaBoleto").Value = Convert.DBNull
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike insert and update, the key is sent as given, so a zero key goes in as 0, not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroBoletoDAL._excluir
        ' Define o comando com uma instância consultada
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)
        ' The builder only declares @Cd_PessoaUsuaria and ignores its key argument, so the value
        ' must be set here before executing.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Outros Métodos "

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroBoletoDAL._existe
        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroBoletoDALSQL._existeSQLSelect(CdPessoaUsuaria), BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The scalar is held as a String. When there is no row, ExecuteScalar returns Nothing,
        ' which VB treats as equal to an empty string, giving False. A first column of 7 becomes
        ' "7" and gives True.
        Dim obj As String

        Try
            obj = cmd.ExecuteScalar()

            If obj <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, implicitly converted to Integer. An empty result
    ''' gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroBoletoDAL._consultarIdentificador
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroBoletoDALSQL._consultarSQLSelectIdentificador(), BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar for the user key as an Integer, with a database NULL mapped to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroBoletoDAL._obterNoCheckSum
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroBoletoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria), BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                ' This runs the query a second time, so the value returned comes from a separate
                ' execution from the one tested for NULL above.
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " Consultar Comandos "
    '**
    '* Retorna o comando de inserção SQL, já com os parâmetros inclusos
    '**
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'Define a string padrão
        Dim SQL As String = ParametroBoletoDALSQL._consultarSQLInsert()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        ' Size and source column only matter when a DataAdapter binds rows. Here callers assign
        ' each Value directly.
        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_TipoRecebimentoBaixaBoleto", SqlDbType.Int, 10, "Cd_TipoRecebimentoBaixaBoleto")

        End With

        Return cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'Define a string padrão
        Dim SQL As String = ParametroBoletoDALSQL._consultarSQLUpdate()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_TipoRecebimentoBaixaBoleto", SqlDbType.Int, 10, "Cd_TipoRecebimentoBaixaBoleto")

        End With

        Return cmd

    End Function

    ''' <summary>
    ''' The key argument is not used here. Callers set the parameter value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        'Define a string padrão
        Dim SQL As String = ParametroBoletoDALSQL._consultarSQLDelete()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        ' Define os parâmetros
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd

    End Function
#End Region

End Class
