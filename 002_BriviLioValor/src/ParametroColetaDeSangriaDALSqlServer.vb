' Reads and writes a user's sangria collection parameters, covering agency, bank, account and
' user, in SQL Server. The connection comes from the caller's BancoDeDados and is never opened or
' closed here. SQL text comes from ParametroColetaDeSangriaDALSQL. Lookups attach a typed
' parameter only for each non-zero filter. Insert and update fill parameters declared by private
' builders, turning each zero field into database NULL. SqlException is wrapped in
' ExecuteSqlException with the merged command text and parameters, and other exceptions are
' rethrown.
Imports BriviLio.Valor.Comum.Conversor

Public Class ParametroColetaDeSangriaDALSqlServer
    Implements IParametroColetaDeSangriaDAL


#Region " Métodos de Consulta "
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdAgencia As Integer = 0, Optional CdBanco As Integer = 0, Optional CdConta As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As Common.DbDataReader Implements IParametroColetaDeSangriaDAL._consultar
        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroColetaDeSangriaDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdConta, CdPessoaUsuaria), BDados.Conexao)

        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If

        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The reader stays bound to the caller's connection until the caller closes it. This
            ' method never closes it.
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Looks up by user key only. When the key is zero, nothing is bound and the builder's text
    ''' alone decides the result.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IParametroColetaDeSangriaDAL._obter

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroColetaDeSangriaDALSQL._obterSQLSelect(CdPessoaUsuaria), BDados.Conexao)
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
    ''' The parameter names must match those declared in _consultarComandoIncluir, because values
    ''' are assigned through the collection's string indexer.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO) Implements IParametroColetaDeSangriaDAL._incluir

        ' Define o comando de inserção
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroColetaDeSangriaBO
            ' Each code is written as NULL when zero. For example, CdAgencia 0, CdBanco 1, CdConta
            ' 0 writes NULL, 1, NULL.
            If .CdAgencia <> 0 Then cmd.Parameters("@Cd_Agencia").Value = .CdAgencia Else cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdBanco <> 0 Then cmd.Parameters("@Cd_Banco").Value = .CdBanco Else cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdConta <> 0 Then cmd.Parameters("@Cd_Conta").Value = .CdConta Else cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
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
    ''' Uses the same zero-to-NULL rule as _incluir, so a BO with an unset CdConta sends NULL for
    ''' that column instead of leaving it out.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO) Implements IParametroColetaDeSangriaDAL._alterar

        ' Define o comando de alteração
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroColetaDeSangriaBO
            If .CdAgencia <> 0 Then cmd.Parameters("@Cd_Agencia").Value = .CdAgencia Else cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdBanco <> 0 Then cmd.Parameters("@Cd_Banco").Value = .CdBanco Else cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdConta <> 0 Then cmd.Parameters("@Cd_Conta").Value = .CdConta Else cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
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
    ''' The key is bound as given with no zero check, so a zero key is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroColetaDeSangriaDAL._excluir
        ' Define o comando com uma instância consultada
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)
        ' The builder only declares @Cd_PessoaUsuaria and leaves it without a value, so it must be
        ' assigned before ExecuteNonQuery.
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

    ''' <summary>
    ''' Like the other lookups, the key is bound only when it is non-zero.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroColetaDeSangriaDAL._existe
        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroColetaDeSangriaDALSQL._existeSQLSelect(CdPessoaUsuaria), BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' ExecuteScalar's result is converted to String. No row gives Nothing, which compares
        ' equal to String.Empty and returns False. An empty-string value also returns False, and
        ' any other text returns True.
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
    ''' Takes the identifier query's single value as an Integer. No row gives Nothing, which the
    ''' implicit conversion turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroColetaDeSangriaDAL._consultarIdentificador
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroColetaDeSangriaDALSQL._consultarSQLSelectIdentificador(), BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Maps a database NULL scalar to 0; otherwise it returns the value converted to Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroColetaDeSangriaDAL._obterNoCheckSum
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ParametroColetaDeSangriaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria), BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            ' Each ExecuteScalar call runs the query again, so the NULL test and the value
            ' returned come from two separate executions.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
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
        Dim SQL As String = ParametroColetaDeSangriaDALSQL._consultarSQLInsert()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        ' Declares every column the insert text uses, with nothing assigned yet. _incluir fills
        ' each value afterwards, and the size and source column play no part when values are
        ' assigned directly.
        With cmd.Parameters
            .Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can reuse the same
    ''' field mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'Define a string padrão
        Dim SQL As String = ParametroColetaDeSangriaDALSQL._consultarSQLUpdate()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        With cmd.Parameters
            .Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        End With

        Return cmd

    End Function

    ''' <summary>
    ''' The key argument is accepted but not used. Only the parameter is declared, and _excluir
    ''' assigns its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        'Define a string padrão
        Dim SQL As String = ParametroColetaDeSangriaDALSQL._consultarSQLDelete()

        ' Cria o comando
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, conexao)

        ' Define os parâmetros
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd

    End Function
#End Region

End Class
