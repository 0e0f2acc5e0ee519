' Runs SQL Server commands for rows identified by three integer codes (supply, fidelity
' accumulation and user person): reading, inserting, updating, deleting, existence checks and
' scalar lookups. The SQL text comes from AcumuloFidelidadeAdministradoraAbastecimentoDALSQL. This
' class only attaches parameters and executes them on the connection held by BancoDeDados. The
' methods are private interface implementations, so callers reach them only through
' IAcumuloFidelidadeAdministradoraAbastecimentoDAL. A code of zero means "no value": queries skip
' binding it, and inserts and updates send NULL. Every SqlException raised during execution is
' rewrapped as ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' Each data method builds a SqlCommand on BDados.Conexao and runs it in whatever state the caller
''' left that connection, never opening or closing it here.
''' </summary>
Public Class AcumuloFidelidadeAdministradoraAbastecimentoDALSqlServer
    Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL

    ''' <summary>
    ''' Returns a live reader over the rows matching the nonzero codes. The same three values go
    ''' both to the SQL builder and to the parameter binding, so both must agree on which filters
    ''' exist. The caller owns the reader and must close it; until then, unless MARS is enabled,
    ''' other commands on that connection fail.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Int32 = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As System.Data.Common.DbDataReader Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._consultar
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLSelect(CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)

        ' Zero means the filter was not supplied and no parameter is created. For example,
        ' CdAbastecimento = 0 with CdPessoaUsuaria = 7 binds only @CdPessoaUsuaria.
        If CdAbastecimento <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return sqlComando.ExecuteReader
        Catch ex As SqlException
            ' The original SqlException is kept as the inner exception, and the message is built
            ' by MergeSqlEParametro from this command. Callers therefore see a single exception
            ' type for database failures.
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _consultar but with the _obterSQLSelect text and all three codes required. A
    ''' zero still leaves its parameter out. The ByRef arguments are only read here.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Int32, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._obter
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._obterSQLSelect(CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)

        If CdAbastecimento <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If
        ' Parameter names here have no underscore, unlike the @Cd_ names used by the insert,
        ' update and delete commands.
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return sqlComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO) Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._incluir
        ' The builder has already declared the three @Cd_ parameters, which is why the name
        ' lookups below succeed. Renaming a parameter there requires renaming it here as well.
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With AcumuloFidelidadeAdministradoraAbastecimentoBO
            If .CdAbastecimento <> 0 Then
                sqlComando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                sqlComando.Parameters("@Cd_Abastecimento").Value = System.Convert.DBNull
            End If

            If .CdAcumuloFidelidadeAdministradora <> 0 Then
                sqlComando.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
            Else
                sqlComando.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = System.Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so an insert that writes nothing still returns
            ' normally.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same zero-to-NULL mapping as _incluir but with the update text. All three codes are
    ''' bound the same way, so the update SQL alone decides which columns locate the row and which
    ''' change.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO) Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._alterar
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With AcumuloFidelidadeAdministradoraAbastecimentoBO
            If .CdAbastecimento <> 0 Then
                sqlComando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                sqlComando.Parameters("@Cd_Abastecimento").Value = System.Convert.DBNull
            End If

            If .CdAcumuloFidelidadeAdministradora <> 0 Then
                sqlComando.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
            Else
                sqlComando.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = System.Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

        End With

        Try
            ' As with the insert, an update matching no row raises nothing.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the insert and update, zero codes are bound here as the integer 0, not as DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Int32, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._excluir
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)

        sqlComando.Parameters("@Cd_Abastecimento").Value = CdAbastecimento
        sqlComando.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            ' Deleting zero rows is not reported as an error.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a value. ExecuteScalar gives the first column of
    ''' the first row, or Nothing when no row comes back, and CStr(Nothing) is an empty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Int32, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._existe
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._existeSQLSelect(CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim localID As String

        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)
        If CdAbastecimento <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            localID = CStr(sqlComando.ExecuteScalar())
            ' For example, a first column of 12 gives "12" and returns True; no rows gives "" and
            ' returns False.
            If localID <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query without parameters and converts its single value with CInt. When
    ''' no row is returned, ExecuteScalar yields Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._consultarIdentificador
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLSelectIdentificador()

        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)
        Try
            Return CInt(sqlComando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the checksum query for the given codes, with 0 standing for
    ''' a NULL result.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Int32, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._obterNoCheckSum
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._obterNoCheckSumSQLSelect(CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)

        If CdAbastecimento <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The query runs twice, once to test for DBNull and once to read the value, so both
            ' runs must see the same data. A NULL gives 0. No rows gives Nothing, which is not
            ' DBNull, and CInt(Nothing) is also 0.
            If IsDBNull(sqlComando.ExecuteScalar) Then Return 0 Else Return CInt(sqlComando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks whether a row is found for a user person and a supply. Here the SQL text is built
    ''' without the codes, so passing 0 for either code leaves that parameter unbound while the text
    ''' stays the same.
    ''' </summary>
    Private Function _verificarSeHouveAcumulo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Int32) As Boolean Implements IAcumuloFidelidadeAdministradoraAbastecimentoDAL._verificarSeHouveAcumulo
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._verificarSeHouveAcumuloSQL()
        Dim localID As String

        Dim sqlComando As New SqlCommand(sqlTexto, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdAbastecimento <> 0 Then
            With sqlComando
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try
            ' Uses the same empty-string test as _existe: any non-empty first value means True.
            localID = CStr(sqlComando.ExecuteScalar())
            If localID <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(sqlComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command on the given connection, which must be a SqlConnection or the
    ''' CType cast throws InvalidCastException. Each parameter gets SqlDbType.Int, size 10 and a
    ''' source column named like it without the @, letting a data adapter map DataRow columns.
    ''' _incluir sets the values.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLInsert()
        Dim sqlComando As New SqlCommand(sqlTexto, CType(conexao, SqlConnection))

        sqlComando.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        sqlComando.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return sqlComando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder but with the update text; _alterar
    ''' fills in the values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLUpdate()
        Dim sqlComando As New SqlCommand(sqlTexto, CType(conexao, SqlConnection))

        sqlComando.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        sqlComando.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return sqlComando
    End Function

    ''' <summary>
    ''' Declares the three delete parameters without values. _excluir sets them from its own
    ''' arguments after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAbastecimento As Int32, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand
        Dim sqlTexto As String = AcumuloFidelidadeAdministradoraAbastecimentoDALSQL._consultarSQLDelete()
        Dim sqlComando As New SqlCommand(sqlTexto, CType(conexao, SqlConnection))

        sqlComando.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        sqlComando.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return sqlComando
    End Function
End Class
