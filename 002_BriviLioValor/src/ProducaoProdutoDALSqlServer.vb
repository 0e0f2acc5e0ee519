Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' Data access for production records on SQL Server. Every method runs on BDados.Conexao and turns
''' a SqlException into ExecuteSqlException, keeping the original as the inner exception.
''' </summary>
Public Class ProducaoProdutoDALSqlServer

    Implements IProducaoProdutoDAL

    ''' <summary>
    ''' Returns a reader over the records that match the given filters. A zero argument means that
    ''' filter is not used.
    ''' </summary>
    Private Function __consultar(ByRef BDados As BancoDeDados, Optional CdCaixa As Integer = 0, Optional CdFuncionario As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProducaoProduto As Integer = 0, Optional IcSincronizado As Integer = 0) As System.Data.Common.DbDataReader Implements IProducaoProdutoDAL._consultar
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._consultarSQLSelect(CdCaixa, CdFuncionario, CdPessoaUsuaria, CdProducaoProduto, IcSincronizado)
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        'Adiciona os parametros
        If CdCaixa <> 0 Then
            ' A parameter is added only for a nonzero value, and the SQL builder gets the same
            ' values. The two must stay in step, or the text and the parameter list no longer
            ' match.
            With sqlCommand
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If CdFuncionario <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProducaoProduto <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If
        If IcSincronizado <> 0 Then
            With sqlCommand
                .Parameters.Add("@IcSincronizado", SqlDbType.Int)
                .Parameters("@IcSincronizado").Value = IcSincronizado
            End With
        End If
        'Tenta executar o comando
        Try
            Dim dados As SqlDataReader
            ' Ownership of the open reader passes to the caller, who has to close it before the
            ' connection can run another command.
            dados = sqlCommand.ExecuteReader()
            Return dados
        Catch ex As SqlException
            ' The message merges the failing command's parameter values into the server error, so
            ' the data that caused it can be seen.
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            'joga a excessao para quem chamou esta funcao para tratamento
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one record by user and record code. A zero code gets no parameter, following the
    ''' same rule as the query method.
    ''' </summary>
    Private Function __obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As System.Data.Common.DbDataReader Implements IProducaoProdutoDAL._obter
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProducaoProduto)
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        'Adiciona os parametros
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProducaoProduto <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If
        'Tenta executar o comando
        Try
            Dim dados As SqlDataReader
            dados = sqlCommand.ExecuteReader()
            Return dados
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            'joga a excessao para quem chamou esta funcao para tratamento
            Throw ex
        End Try
    End Function

    Private Sub __incluir(ByRef BDados As BancoDeDados, ByRef ProducaoProdutoBO As ProducaoProdutoBO) Implements IProducaoProdutoDAL._incluir
        'Cria o comando SqlServer atraves da funcao que o retorna pronto
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' Parameters are looked up by name here, so these names must match the ones created in
        ' _consultarComandoIncluir. A missing name throws before the insert runs. A value of 0 is
        ' stored as NULL, so zero can never be saved as a real code or flag.
        With ProducaoProdutoBO
            'Preenche os parametros pelo nome (prefixo dos parametros eh
            'configuravel na string de conexao ou com
            'Comando.Parameters.AddWithValue("@parametro", valor)
            If .CdCaixa <> 0 Then
                Comando.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                Comando.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdFuncionario <> 0 Then
                Comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                Comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProducaoProduto <> 0 Then
                Comando.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
            Else
                Comando.Parameters("@Cd_ProducaoProduto").Value = Convert.DBNull
            End If
            ' An unset date is sent as NULL. SqlDbType.DateTime cannot hold dates before 1753.
            If .DtProducaoProduto <> Nothing Then
                Comando.Parameters("@Dt_ProducaoProduto").Value = .DtProducaoProduto
            Else
                Comando.Parameters("@Dt_ProducaoProduto").Value = Convert.DBNull
            End If
            If .IcSincronizado <> 0 Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        'Tenta executar o comando
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same zero-to-NULL and unset-date rules as the insert. The parameter names must
    ''' match _consultarComandoAtualizar.
    ''' </summary>
    Private Sub __alterar(ByRef BDados As BancoDeDados, ByRef ProducaoProdutoBO As ProducaoProdutoBO) Implements IProducaoProdutoDAL._alterar
        'Cria o comando SqlServer atraves da funcao que o retorna pronto
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ProducaoProdutoBO
            'Preenche os parametros pelo nome (prefixo dos parametros eh
            'configuravel na string de conexao ou com
            'Comando.Parameters.AddWithValue("@parametro", valor)
            If .CdCaixa <> 0 Then
                Comando.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                Comando.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdFuncionario <> 0 Then
                Comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                Comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProducaoProduto <> 0 Then
                Comando.Parameters("@Cd_ProducaoProduto").Value = .CdProducaoProduto
            Else
                Comando.Parameters("@Cd_ProducaoProduto").Value = Convert.DBNull
            End If
            If .DtProducaoProduto <> Nothing Then
                Comando.Parameters("@Dt_ProducaoProduto").Value = .DtProducaoProduto
            Else
                Comando.Parameters("@Dt_ProducaoProduto").Value = Convert.DBNull
            End If
            If .IcSincronizado <> 0 Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        'Tenta executar o comando
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike insert and update, zero values are sent as 0, not as NULL.
    ''' </summary>
    Private Sub __excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) Implements IProducaoProdutoDAL._excluir
        'Cria o comando SqlServer atraves da funcao que o retorna pronto
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProducaoProduto)
        'Preenche os parametros pelo nome (prefixo dos parametros eh configuravel na string de conexao ou com
        'Comando.Parameters.AddWithValue("@parametro", valor)
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Cd_ProducaoProduto").Value = CdProducaoProduto
        'Tenta executar o comando
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the query returns a non-empty value, False otherwise.
    ''' </summary>
    Private Function __existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As Boolean Implements IProducaoProdutoDAL._existe
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProducaoProduto)
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        'Adiciona os parametros
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProducaoProduto <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If
        'Tenta executar o comando
        Try
            Dim chave As String
            ' With no matching row ExecuteScalar gives Nothing. VB compares Nothing as equal to
            ' String.Empty, so that case returns False.
            chave = sqlCommand.ExecuteScalar()
            If Not chave = String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            'joga a excessao para quem chamou esta funcao para tratamento
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query as an Integer.
    ''' </summary>
    Private Function __consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProducaoProdutoDAL._consultarIdentificador
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._consultarSQLSelectIdentificador()
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        'Tenta executar o comando
        Try
            ' If the query returns no row, CInt(Nothing) gives 0.
            Return CInt(sqlCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            'joga a excessao para quem chamou esta funcao para tratamento
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the record's checksum. A NULL result and a missing row both come back as 0.
    ''' </summary>
    Private Function __obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As Integer Implements IProducaoProdutoDAL._obterNoCheckSum
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProducaoProduto)
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        'Adiciona os parametros
        If CdPessoaUsuaria <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProducaoProduto <> 0 Then
            With sqlCommand
                .Parameters.Add("@CdProducaoProduto", SqlDbType.Int)
                .Parameters("@CdProducaoProduto").Value = CdProducaoProduto
            End With
        End If
        'Tenta executar o comando
        Try
            ' A NULL result returns 0 here. With no row, ExecuteScalar gives Nothing, which is not
            ' DBNull, so the second call runs and CInt(Nothing) yields 0. The value is read by a
            ' second execution of the same query.
            If IsDBNull(sqlCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(sqlCommand.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
        Catch ex As Exception
            'joga a excessao para quem chamou esta funcao para tratamento
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no value set. The caller
    ''' fills them by name. Size 10 has no effect on Int and DateTime, which are fixed-size types.
    ''' The source column names only matter when the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._consultarSQLInsert()
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, conexao)
        'Adiciona os parametros
        sqlCommand.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        sqlCommand.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        sqlCommand.Parameters.Add("@Dt_ProducaoProduto", SqlDbType.DateTime, 10, "Dt_ProducaoProduto")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
        Return sqlCommand
    End Function

    ''' <summary>
    ''' Same parameter set as the insert. The names must match the placeholders produced by
    ''' _consultarSQLUpdate and the lookups in __alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ProducaoProdutoDALSQL._consultarSQLUpdate()
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, conexao)
        'Adiciona os parametros
        sqlCommand.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        sqlCommand.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        sqlCommand.Parameters.Add("@Dt_ProducaoProduto", SqlDbType.DateTime, 10, "Dt_ProducaoProduto")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")
        Return sqlCommand
    End Function

    ''' <summary>
    ''' Declares only the two key parameters. Their values are assigned by the caller, __excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As Common.DbCommand
        'Cria o comando sql como uma string + CommandType
        Dim sql As String = ProducaoProdutoDALSQL._consultarSQLDelete()
        'Cria o command SqlServer atraves de sua classe
        Dim sqlCommand As New System.Data.SqlClient.SqlCommand(sql, conexao)
        'Adiciona os parametros
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Cd_ProducaoProduto", SqlDbType.Int, 10, "Cd_ProducaoProduto")
        Return sqlCommand
    End Function
End Class
