' Implements the TEF parameter data access contract against SQL Server, reading and writing
' records keyed by IdCliente and IdTefHouse with a store text in DsLoja. Each public-contract
' method takes its SQL text from ParametroTEFDALSQL, binds values to a SqlCommand on the
' connection held by BancoDeDados, and executes it. The private builders at the end prepare the
' insert, update and delete commands, and the contract methods fill in their parameter values.
' Every SqlException is rethrown as an ExecuteSqlException built from the command and the original
' error, which is kept as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ParametroTEFDALSqlServer
    Implements IParametroTEFDAL

#Region "Métodos da interface implementada"

    ''' <summary>
    ''' Zero ids and an empty store text mean "no filter". The same values go to the SQL builder, so
    ''' the text it returns for a zero or empty input must not reference the matching placeholder.
    ''' The open reader is handed back to the caller, which owns closing it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional IdCliente As Integer = 0, Optional IdTefHouse As Integer = 0, Optional DsLoja As String = "") As DbDataReader Implements IParametroTEFDAL._consultar

        'sql
        Dim sql As String = ParametroTEFDALSQL._consultarSQLSelect(IdCliente, IdTefHouse, DsLoja)

        'comando para executar o SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        'parametro
        If (IdCliente <> Nothing) Then
            ' For an Integer, Nothing is 0. An id of 0 therefore never becomes a parameter:
            ' IdCliente 0 with IdTefHouse 7 binds only @IdTefHouse.
            With comando
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        'parametro
        If (IdTefHouse <> Nothing) Then
            With comando
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        'parametro
        If DsLoja <> String.Empty Then
            ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing store
            ' text also skips this parameter.
            With comando
                .Parameters.Add("@DsLoja", SqlDbType.VarChar)
                .Parameters("@DsLoja").Value = DsLoja
            End With
        End If

        'retorna o resultado do comando
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' Only SQL errors are wrapped; any other exception propagates through the next catch
            ' unchanged in type.
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Uses the same zero-means-absent rule as _consultar, but has no store filter, and the SQL
    ''' comes from the builder meant for fetching a single record.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As DbDataReader Implements IParametroTEFDAL._obter

        'sql
        Dim sql As String = ParametroTEFDALSQL._obterSQLSelect(IdCliente, IdTefHouse)

        'comando para executar o SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        'parametro
        If (IdCliente <> Nothing) Then
            With comando
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        'parametro
        If (IdTefHouse <> Nothing) Then
            With comando
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        'retorna o resultado do comando
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with all three placeholders declared, then assigns every one, so
    ''' none is left without a value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO) Implements IParametroTEFDAL._incluir

        'comando para executar a query
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        'parametros
        With ParametroTEFBO

            ' A Nothing store text is stored as an empty string, not NULL.
            If Not .DsLoja Is Nothing Then comando.Parameters("@DsLoja").Value = .DsLoja Else comando.Parameters("@DsLoja").Value = String.Empty
            ' An id of 0 is written as SQL NULL: IdCliente 0 inserts NULL, while IdCliente 12
            ' inserts 12.
            If .IdCliente <> Nothing Then comando.Parameters("@IdCliente").Value = .IdCliente Else comando.Parameters("@IdCliente").Value = Convert.DBNull
            If .IdTefHouse <> Nothing Then comando.Parameters("@IdTefHouse").Value = .IdTefHouse Else comando.Parameters("@IdTefHouse").Value = Convert.DBNull

        End With

        'executando o comando
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same value mapping as _incluir (Nothing store text to empty, zero id to NULL),
    ''' but uses the update statement.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO) Implements IParametroTEFDAL._alterar

        'comando para executar a query
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        'parametros
        With ParametroTEFBO

            If Not .DsLoja Is Nothing Then comando.Parameters("@DsLoja").Value = .DsLoja Else comando.Parameters("@DsLoja").Value = String.Empty
            If .IdCliente <> Nothing Then comando.Parameters("@IdCliente").Value = .IdCliente Else comando.Parameters("@IdCliente").Value = Convert.DBNull
            If .IdTefHouse <> Nothing Then comando.Parameters("@IdTefHouse").Value = .IdTefHouse Else comando.Parameters("@IdTefHouse").Value = Convert.DBNull

        End With

        'executando o comando
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the read methods, both ids are always bound here, even when zero, because the delete
    ''' command declares both placeholders.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) Implements IParametroTEFDAL._excluir

        'comando
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdCliente, IdTefHouse)

        'parametros
        comando.Parameters("@IdCliente").Value = IdCliente
        comando.Parameters("@IdTefHouse").Value = IdTefHouse

        'executando o comando
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' The result depends on whether the query's scalar result is non-empty text, not on how many
    ''' rows match.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Boolean Implements IParametroTEFDAL._existe

        'sql
        Dim Sql As String = ParametroTEFDALSQL._existeSQLSelect(IdCliente, IdTefHouse)

        'comando para executar o SQL
        Dim comando As New SqlCommand(Sql, BDados.Conexao)

        'parametros
        If (IdCliente <> Nothing) Then
            With comando
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If (IdTefHouse <> Nothing) Then
            With comando
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        'executa o comando
        Dim nmrRegistros As String
        Try
            ' ExecuteScalar gives the first column of the first row, or Nothing when no row comes
            ' back. The assignment converts it to String.
            nmrRegistros = comando.ExecuteScalar
            ' A Nothing result (no row) compares equal to String.Empty in VB, so an absent row
            ' yields False.
            If nmrRegistros <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters. The scalar result is converted implicitly to
    ''' Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroTEFDAL._consultarIdentificador

        'SQL
        Dim sql As String = ParametroTEFDALSQL._consultarSQLSelectIdentificador()

        'comando para executar o SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        'retorna o identificador gerado
        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Builds and binds like _obter, but returns a single integer rather than a reader.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Integer Implements IParametroTEFDAL._obterNoCheckSum
        'sql
        Dim sql As String = ParametroTEFDALSQL._obterNoCheckSumSQLSelect(IdCliente, IdTefHouse)

        'comando para executar o SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        'parametro
        If (IdCliente <> Nothing) Then
            With comando
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        'parametro
        If (IdTefHouse <> Nothing) Then
            With comando
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        'retorna o resultado do comando
        Try
            ' The query runs once here to test for DBNull, and a DBNull result returns 0.
            ' Otherwise it runs a second time, and that result is converted to Integer.
            If IsDBNull(comando.ExecuteScalar) Then Return 0
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch erro As Exception
            Throw erro
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Declares the parameters with types, sizes and source column names but no values. _incluir
    ''' must set every value before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        'SQL
        Dim sql As String = ParametroTEFDALSQL._consultarSQLInsert()

        'comando
        Dim comando As New SqlCommand(sql, conexao)

        'atribuindo os parametros
        With comando
            ' For a VarChar parameter the size caps what is sent, so store texts longer than 20
            ' characters are cut to 20.
            .Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Has the same parameter layout as the insert builder, so _alterar can fill both commands the
    ''' same way. Only the SQL text differs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        'SQL
        Dim sql As String = ParametroTEFDALSQL._consultarSQLUpdate()

        'comando
        Dim comando As New SqlCommand(sql, conexao)

        'atribuindo os parametros
        With comando
            .Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Declares only the two id placeholders, whose values _excluir assigns after this returns. The
    ''' id arguments are not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As DbCommand

        'SQL
        Dim sql As String = ParametroTEFDALSQL._consultarSQLDelete()

        'comando
        Dim comando As New SqlCommand(sql, conexao)

        'atribuindo os parametros
        With comando
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        End With

        Return comando

    End Function

#End Region

End Class
