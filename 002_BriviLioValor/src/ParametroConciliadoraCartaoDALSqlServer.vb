' Maps card-reconciliation parameter records, keyed by a user person code, onto SQL Server
' commands over the connection held by a BancoDeDados object. Each operation takes its SQL text
' from ParametroConciliadoraCartaoDALSQL, binds typed parameters and executes on that connection,
' so opening and closing it is left to the caller. Inserts and updates share one binding rule:
' null strings become empty strings, and codes equal to Nothing become DBNull. Every SqlException
' is rewrapped in an ExecuteSqlException, built from the command through MergeSqlEParametro, with
' the original error kept as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Public Class ParametroConciliadoraCartaoDALSqlServer
    Implements IParametroConciliadoraCartaoDAL
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IParametroConciliadoraCartaoDAL._consultar
        Dim sSQL As String
        sSQL = ParametroConciliadoraCartaoDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With var_Comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return var_Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as _consultar but takes its text from _obterSQLSelect, and the code is
    ''' required here rather than optional. A code of 0 still skips the parameter binding.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IParametroConciliadoraCartaoDAL._obter
        Dim sSQL As String
        sSQL = ParametroConciliadoraCartaoDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With var_Comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return var_Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' The command comes back from _consultarComandoIncluir with all six parameters already
    ''' declared, so this method only assigns values, and the names used here must match those
    ''' declarations exactly.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO) Implements IParametroConciliadoraCartaoDAL._incluir
        Dim var_Comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroConciliadoraCartaoBO
            ' The test compares against Nothing, so a code holding its type's default value (0 for
            ' a number) is stored as a database NULL rather than as 0.
            If .CdConciliadoraCartao <> Nothing Then
                var_Comando.Parameters("@Cd_ConciliadoraCartao").Value = .CdConciliadoraCartao
            Else
                var_Comando.Parameters("@Cd_ConciliadoraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                var_Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                var_Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' A null string is written as an empty string, not NULL, so these columns never
            ' receive NULL from this method.
            If .DsChaveAPI IsNot Nothing Then
                var_Comando.Parameters("@Ds_ChaveAPI").Value = .DsChaveAPI
            Else
                var_Comando.Parameters("@Ds_ChaveAPI").Value = String.Empty
            End If
            If .DsEmpresaNaConciliadora IsNot Nothing Then
                var_Comando.Parameters("@Ds_EmpresaNaConciliadora").Value = .DsEmpresaNaConciliadora
            Else
                var_Comando.Parameters("@Ds_EmpresaNaConciliadora").Value = String.Empty
            End If
            If .DsEstabelecimento IsNot Nothing Then
                var_Comando.Parameters("@Ds_Estabelecimento").Value = .DsEstabelecimento
            Else
                var_Comando.Parameters("@Ds_Estabelecimento").Value = String.Empty
            End If
            If .DsSenhaNaConciliadora IsNot Nothing Then
                var_Comando.Parameters("@Ds_SenhaNaConciliadora").Value = .DsSenhaNaConciliadora
            Else
                var_Comando.Parameters("@Ds_SenhaNaConciliadora").Value = String.Empty
            End If
        End With
        ' Any non-SQL exception is passed on unchanged; only SqlException is rewrapped with
        ' parameter detail.
        Try
            var_Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same value rules as _incluir: default codes become DBNull and null strings become
    ''' empty. The only difference is that the command text comes from the update builder, so the
    ''' row to change is chosen by whatever key that SQL filters on.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO) Implements IParametroConciliadoraCartaoDAL._alterar
        Dim var_Comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroConciliadoraCartaoBO
            If .CdConciliadoraCartao <> Nothing Then
                var_Comando.Parameters("@Cd_ConciliadoraCartao").Value = .CdConciliadoraCartao
            Else
                var_Comando.Parameters("@Cd_ConciliadoraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                var_Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                var_Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsChaveAPI IsNot Nothing Then
                var_Comando.Parameters("@Ds_ChaveAPI").Value = .DsChaveAPI
            Else
                var_Comando.Parameters("@Ds_ChaveAPI").Value = String.Empty
            End If
            If .DsEmpresaNaConciliadora IsNot Nothing Then
                var_Comando.Parameters("@Ds_EmpresaNaConciliadora").Value = .DsEmpresaNaConciliadora
            Else
                var_Comando.Parameters("@Ds_EmpresaNaConciliadora").Value = String.Empty
            End If
            If .DsEstabelecimento IsNot Nothing Then
                var_Comando.Parameters("@Ds_Estabelecimento").Value = .DsEstabelecimento
            Else
                var_Comando.Parameters("@Ds_Estabelecimento").Value = String.Empty
            End If
            If .DsSenhaNaConciliadora IsNot Nothing Then
                var_Comando.Parameters("@Ds_SenhaNaConciliadora").Value = .DsSenhaNaConciliadora
            Else
                var_Comando.Parameters("@Ds_SenhaNaConciliadora").Value = String.Empty
            End If
        End With
        Try
            var_Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroConciliadoraCartaoDAL._excluir
        Dim var_Comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        var_Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            var_Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reduces the first column of the first row to a Boolean. If there are no rows, ExecuteScalar
    ''' gives Nothing, which converts to a Nothing string. In VB, Nothing equals String.Empty, so
    ''' that case returns False. Any non-empty value returns True, and so does a database NULL.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroConciliadoraCartaoDAL._existe
        Dim sSQL As String
        sSQL = ParametroConciliadoraCartaoDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With var_Comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Dim ocnt_Escalar As Object = var_Comando.ExecuteScalar
            If IsDBNull(ocnt_Escalar) Then Return True
            ' This is an implicit conversion from Object to String, so a scalar that cannot
            ' convert to a string raises an exception, which the catch below passes on.
            Dim ocnt_Existe As String = ocnt_Escalar
            If ocnt_Existe <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar Object is implicitly converted to the Integer return type. A NULL or non-numeric
    ''' result therefore fails the conversion and the exception propagates to the caller.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroConciliadoraCartaoDAL._consultarIdentificador
        Dim sSQL As String
        sSQL = ParametroConciliadoraCartaoDALSQL._consultarSQLSelectIdentificador()
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Try
            Return var_Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the scalar query once to test for a database NULL, returning Nothing (0 for Integer) in
    ''' that case. Otherwise it runs the query again and converts the second result to Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroConciliadoraCartaoDAL._obterNoCheckSum
        Dim sSQL As String
        sSQL = ParametroConciliadoraCartaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With var_Comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            If IsDBNull(var_Comando.ExecuteScalar()) Then
                Return Nothing
            End If
            Return var_Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(var_Comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with one declared parameter per column. The fourth argument names
    ''' the source column; it would only matter to a data adapter, since callers here set Value
    ''' directly. String parameters carry a maximum size, 40 for the API key and 10 for the others,
    ''' and SqlClient sends at most that many characters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comando As String
        comando = ParametroConciliadoraCartaoDALSQL._consultarSQLInsert()
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(comando, conexao)
        var_Comando.Parameters.Add("@Cd_ConciliadoraCartao", SqlDbType.Int, 10, "Cd_ConciliadoraCartao")
        var_Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        var_Comando.Parameters.Add("@Ds_ChaveAPI", SqlDbType.VarChar, 40, "Ds_ChaveAPI")
        var_Comando.Parameters.Add("@Ds_EmpresaNaConciliadora", SqlDbType.VarChar, 10, "Ds_EmpresaNaConciliadora")
        var_Comando.Parameters.Add("@Ds_Estabelecimento", SqlDbType.VarChar, 10, "Ds_Estabelecimento")
        var_Comando.Parameters.Add("@Ds_SenhaNaConciliadora", SqlDbType.VarChar, 10, "Ds_SenhaNaConciliadora")
        Return var_Comando
    End Function
    ''' <summary>
    ''' Declares the same six parameters, with the same sizes, as the insert helper. Any column
    ''' change must be made in both places and in the update SQL text, or parameter lookups by name
    ''' will fail.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comando As String
        comando = ParametroConciliadoraCartaoDALSQL._consultarSQLUpdate()
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(comando, conexao)
        var_Comando.Parameters.Add("@Cd_ConciliadoraCartao", SqlDbType.Int, 10, "Cd_ConciliadoraCartao")
        var_Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        var_Comando.Parameters.Add("@Ds_ChaveAPI", SqlDbType.VarChar, 40, "Ds_ChaveAPI")
        var_Comando.Parameters.Add("@Ds_EmpresaNaConciliadora", SqlDbType.VarChar, 10, "Ds_EmpresaNaConciliadora")
        var_Comando.Parameters.Add("@Ds_Estabelecimento", SqlDbType.VarChar, 10, "Ds_Estabelecimento")
        var_Comando.Parameters.Add("@Ds_SenhaNaConciliadora", SqlDbType.VarChar, 10, "Ds_SenhaNaConciliadora")
        Return var_Comando
    End Function
    ''' <summary>
    ''' Declares only the key parameter and returns it without a value; _excluir assigns the value
    ''' before executing.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim comando As String
        comando = ParametroConciliadoraCartaoDALSQL._consultarSQLDelete()
        Dim var_Comando As New System.Data.SqlClient.SqlCommand(comando, conexao)
        var_Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return var_Comando
    End Function

End Class
