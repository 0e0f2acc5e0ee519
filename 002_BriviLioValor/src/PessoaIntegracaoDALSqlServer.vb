' Reads and writes person-integration records in SQL Server through ADO.NET commands. The SQL text
' comes from PessoaIntegracaoDALSQL, and each command runs on the open connection held by the
' BancoDeDados passed in. Reads return an open reader or a scalar. Inserts and updates take their
' values from a PessoaIntegracaoBO and go through command builders that declare parameters before
' values are filled in. Every method wraps a SqlException in ExecuteSqlException, whose message
' merges the failing command with the error.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class PessoaIntegracaoDALSqlServer
    Implements IPessoaIntegracaoDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Int32 = 0) As DbDataReader Implements IPessoaIntegracaoDAL._consultar
        Dim SQL As String
        SQL = PessoaIntegracaoDALSQL._consultarSQLSelect(CdPessoa)
        Dim SQLCommand As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        If CdPessoa <> 0 Then
            With SQLCommand
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            Dim DReader As SqlDataReader
            DReader = SQLCommand.ExecuteReader
            Return DReader
        Catch e As SqlException
            ' MergeSqlEParametro receives the command itself, so the wrapped message can carry the
            ' statement and its parameters along with the SQL error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a single-person read the same way as _consultar, with the parameter added only for a
    ''' nonzero code. The caller also owns the returned open reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As DbDataReader Implements IPessoaIntegracaoDAL._obter
        Dim SQL As String
        SQL = PessoaIntegracaoDALSQL._obterSQLSelect(CdPessoa)
        Dim SQLCommand As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        If CdPessoa <> 0 Then
            With SQLCommand
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            Dim DReader As SqlDataReader
            DReader = SQLCommand.ExecuteReader
            Return DReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The command comes back with all four parameters declared but no values. Each value is set
    ''' here, so every parameter has a value before ExecuteNonQuery runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PessoaIntegracaoBO As PessoaIntegracaoBO) Implements IPessoaIntegracaoDAL._incluir
        Dim cmd As DbCommand

        cmd = _consultarComandoIncluir(BDados.Conexao)

        With PessoaIntegracaoBO
            If Not IsDBNull(.CdOperador) Then
                cmd.Parameters("@Cd_Operador").Value = .CdOperador
            Else
                cmd.Parameters("@Cd_Operador").Value = System.Convert.DBNull
            End If
            ' Zero is treated as "no person" rather than as a real code. For example, CdPessoa = 0
            ' is sent as NULL, while 25 is sent as 25.
            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdPessoaIntegracao) Then
                cmd.Parameters("@Cd_PessoaIntegracao").Value = .CdPessoaIntegracao
            Else
                cmd.Parameters("@Cd_PessoaIntegracao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CType(cmd, IDbCommand), e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the parameters exactly as _incluir does but runs the update statement, so the same
    ''' value-to-NULL mapping applies. For example, CdPessoa = 0 becomes NULL in the command.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PessoaIntegracaoBO As PessoaIntegracaoBO) Implements IPessoaIntegracaoDAL._alterar
        Dim cmd As DbCommand

        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With PessoaIntegracaoBO
            If Not IsDBNull(.CdOperador) Then
                cmd.Parameters("@Cd_Operador").Value = .CdOperador
            Else
                cmd.Parameters("@Cd_Operador").Value = System.Convert.DBNull
            End If
            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdPessoaIntegracao) Then
                cmd.Parameters("@Cd_PessoaIntegracao").Value = .CdPessoaIntegracao
            Else
                cmd.Parameters("@Cd_PessoaIntegracao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CType(cmd, IDbCommand), e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) Implements IPessoaIntegracaoDAL._excluir
        Dim cmd As DbCommand

        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoa)

        cmd.Parameters("@Cd_Pessoa").Value = CdPessoa

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(CType(cmd, IDbCommand), e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Treats any non-empty scalar as "exists". If the query returns no row, ExecuteScalar gives
    ''' Nothing, CStr keeps it Nothing, and VB compares Nothing equal to String.Empty, so the result
    ''' is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Boolean Implements IPessoaIntegracaoDAL._existe
        Dim SQL As String
        SQL = PessoaIntegracaoDALSQL._existeSQLSelect(CdPessoa)

        Dim SQLCommand As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Dim sResultado As String

        If CdPessoa <> 0 Then
            With SQLCommand
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            sResultado = CStr(SQLCommand.ExecuteScalar())
            If sResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' CInt converts the first column of the first row. If no row comes back, ExecuteScalar yields
    ''' Nothing and CInt(Nothing) gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IPessoaIntegracaoDAL._consultarIdentificador
        Dim SQL As String
        SQL = PessoaIntegracaoDALSQL._consultarSQLSelectIdentificador()
        Dim SQLCommand As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
        Try
            Return CInt(SQLCommand.ExecuteScalar())
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The null test and the returned value come from two separate ExecuteScalar calls. A DBNull
    ''' result gives 0. No row at all gives Nothing, which passes the test, and CInt(Nothing) also
    ''' yields 0. Otherwise the second execution's value is converted, e.g. 12345 returns 12345.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As System.Int32 Implements IPessoaIntegracaoDAL._obterNoCheckSum
        Dim SQL As String
        SQL = PessoaIntegracaoDALSQL._obterNoCheckSumSQLSelect(CdPessoa)
        Dim SQLCommand As New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

        If CdPessoa <> 0 Then
            With SQLCommand
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        Try
            If IsDBNull(SQLCommand.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(SQLCommand.ExecuteScalar)
            End If

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SQLCommand, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with types and source column names but leaves their values
    ''' unset; _incluir fills them in. For fixed-size types like Int and Bit, SqlClient ignores the
    ''' given sizes.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim SQL As String

        SQL = PessoaIntegracaoDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Operador", SqlDbType.Int, 10, "Cd_Operador")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaIntegracao", SqlDbType.Int, 10, "Cd_PessoaIntegracao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can fill the values
    ''' using the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim SQL As String

        SQL = PessoaIntegracaoDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Operador", SqlDbType.Int, 10, "Cd_Operador")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaIntegracao", SqlDbType.Int, 10, "Cd_PessoaIntegracao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the key parameter for the delete statement; _excluir sets its value.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Int32) As DbCommand
        Dim SQL As String

        SQL = PessoaIntegracaoDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")

        Return cmd
    End Function
End Class
