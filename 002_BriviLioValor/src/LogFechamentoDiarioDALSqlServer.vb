' Reads and writes one log record type on SQL Server through ADO.NET, using the connection held by
' the passed BancoDeDados, which must already be open for ExecuteReader, ExecuteScalar and
' ExecuteNonQuery to run. Queries take their SQL text from LogFechamentoDiarioDALSQL, passing the
' key values both to that builder and, when not at their default, as @CdPessoaUsuaria and
' @DtEdicao parameters. Insert, update and delete instead use commands prepared by the private
' builders at the end, with @Cd_/@Dt_ parameters that the public methods fill from the business
' object or the key. Any SqlException is rewrapped as ExecuteSqlException carrying the failing
' command.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Public Class LogFechamentoDiarioDALSqlServer
    Implements ILogFechamentoDiarioDAL

    ''' <summary>
    ''' Returns an open reader over the rows selected by the text built for the given filters. A
    ''' filter left at its default (0 or an unset DateTime) adds no parameter. The caller owns the
    ''' reader and must close it, since the reader keeps the connection busy and the command is not
    ''' disposed here.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEdicao As DateTime = Nothing) As System.Data.Common.DbDataReader Implements ILogFechamentoDiarioDAL._consultar
        Dim cComando As String = LogFechamentoDiarioDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEdicao)
        Dim objComando As New SqlCommand(cComando, CType(BDados.Conexao, SqlConnection))


        ' For an Integer, comparing with Nothing means comparing with 0, so an id of 0 adds no
        ' parameter; if the built text still referenced @CdPessoaUsuaria, execution would fail
        ' with a SqlException for an undeclared variable.
        If CdPessoaUsuaria <> Nothing Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' Nothing for a DateTime is its default value, DateTime.MinValue, so an unset date is
        ' treated as no filter rather than sent as a value.
        If DtEdicao <> Nothing Then
            With objComando
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If
        Try
            Return objComando.ExecuteReader

        Catch oExcecao As SqlException

            ' The new exception keeps the SqlException as its inner exception; its message comes
            ' from ParaString.MergeSqlEParametro, given the failing command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _consultar, with text from _obterSQLSelect; the ByRef keys are only read, never
    ''' assigned, so the caller's values come back unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As DateTime) As System.Data.Common.DbDataReader Implements ILogFechamentoDiarioDAL._obter
        Dim cComando As String = LogFechamentoDiarioDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEdicao)
        Dim objComando As New SqlCommand(cComando, CType(BDados.Conexao, SqlConnection))


        If CdPessoaUsuaria <> Nothing Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If DtEdicao <> Nothing Then
            With objComando
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If
        Try
            Return objComando.ExecuteReader

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Function

    ''' <summary>
    ''' Fills all six parameters of the insert command from the business object, mapping each
    ''' default value to DBNull so the column is stored as NULL. For example, CdUsuarioEdicao = 0
    ''' writes NULL, not 0. Each If sets its parameter in both branches, so every declared parameter
    ''' has a value before execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO) Implements ILogFechamentoDiarioDAL._incluir
        Dim objComando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LogFechamentoDiarioBO

            If .CdPessoaUsuaria <> 0 Then
                objComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                objComando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .CdUsuarioEdicao <> 0 Then
                objComando.Parameters.Item("@Cd_UsuarioEdicao").Value = .CdUsuarioEdicao
            Else
                objComando.Parameters.Item("@Cd_UsuarioEdicao").Value = DBNull.Value
            End If
            ' Dates follow the same rule as the ids: the DateTime default becomes NULL, and any
            ' other value is sent as-is with SqlDbType.DateTime.
            If .DtEdicao <> Nothing Then
                objComando.Parameters.Item("@Dt_Edicao").Value = .DtEdicao
            Else
                objComando.Parameters.Item("@Dt_Edicao").Value = DBNull.Value
            End If
            If .DtFechamentoCaixa <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoCaixa").Value = .DtFechamentoCaixa
            Else
                objComando.Parameters.Item("@Dt_FechamentoCaixa").Value = DBNull.Value
            End If
            If .DtFechamentoFiscal <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoFiscal").Value = .DtFechamentoFiscal
            Else
                objComando.Parameters.Item("@Dt_FechamentoFiscal").Value = DBNull.Value
            End If
            If .DtFechamentoGerencial <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoGerencial").Value = .DtFechamentoGerencial
            Else
                objComando.Parameters.Item("@Dt_FechamentoGerencial").Value = DBNull.Value
            End If

        End With
        Try
            objComando.ExecuteNonQuery()

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)


        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir field by field, but over the update command. Which columns locate the row
    ''' is set by the text from _consultarSQLUpdate, and every parameter, key included, follows the
    ''' default-to-NULL rule.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO) Implements ILogFechamentoDiarioDAL._alterar
        Dim objComando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LogFechamentoDiarioBO

            If .CdPessoaUsuaria <> 0 Then
                objComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                objComando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .CdUsuarioEdicao <> 0 Then
                objComando.Parameters.Item("@Cd_UsuarioEdicao").Value = .CdUsuarioEdicao
            Else
                objComando.Parameters.Item("@Cd_UsuarioEdicao").Value = DBNull.Value
            End If
            If .DtEdicao <> Nothing Then
                objComando.Parameters.Item("@Dt_Edicao").Value = .DtEdicao
            Else
                objComando.Parameters.Item("@Dt_Edicao").Value = DBNull.Value
            End If
            If .DtFechamentoCaixa <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoCaixa").Value = .DtFechamentoCaixa
            Else
                objComando.Parameters.Item("@Dt_FechamentoCaixa").Value = DBNull.Value
            End If
            If .DtFechamentoFiscal <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoFiscal").Value = .DtFechamentoFiscal
            Else
                objComando.Parameters.Item("@Dt_FechamentoFiscal").Value = DBNull.Value
            End If
            If .DtFechamentoGerencial <> Nothing Then
                objComando.Parameters.Item("@Dt_FechamentoGerencial").Value = .DtFechamentoGerencial
            Else
                objComando.Parameters.Item("@Dt_FechamentoGerencial").Value = DBNull.Value
            End If

        End With
        Try
            objComando.ExecuteNonQuery()

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)


        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the two key values, which are assigned directly, without the default-to-NULL
    ''' mapping used by _incluir and _alterar. An unset DtEdicao, DateTime.MinValue, lies outside
    ''' SQL Server's datetime range, so the command fails when run with it.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As DateTime) Implements ILogFechamentoDiarioDAL._excluir
        Dim objComando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEdicao)

        ' The command comes back with both parameters declared but without values, so these
        ' assignments are what bind the key.
        With objComando
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Dt_Edicao").Value = DtEdicao
        End With

        Try
            objComando.ExecuteNonQuery()

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)


        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query's scalar, read as a string, is non-empty.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As DateTime) As Boolean Implements ILogFechamentoDiarioDAL._existe
        Dim cComando As String = LogFechamentoDiarioDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEdicao)
        Dim objComando As New SqlCommand(cComando, CType(BDados.Conexao, SqlConnection))
        Dim cResultado As String

        If CdPessoaUsuaria <> Nothing Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtEdicao <> Nothing Then
            With objComando
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If

        Try
            ' No row gives Nothing, and in Visual Basic Nothing compares equal to String.Empty, so
            ' both no row and an empty string yield False. A numeric scalar such as 1 converts to
            ' "1" and yields True. A DBNull scalar cannot convert to String and raises
            ' InvalidCastException through the general catch.
            cResultado = CType(objComando.ExecuteScalar, String)

            If cResultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Function

    ''' <summary>
    ''' Returns the identifier query's single value as an Integer. A query with no row gives
    ''' Nothing, which CType converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILogFechamentoDiarioDAL._consultarIdentificador
        Dim cComando As String = LogFechamentoDiarioDALSQL._consultarSQLSelectIdentificador
        Dim objComando As New SqlCommand(cComando, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(objComando.ExecuteScalar, Integer)

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao

        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum query's scalar for one key, using the same optional-parameter rule as
    ''' the other queries.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As DateTime) As Integer Implements ILogFechamentoDiarioDAL._obterNoCheckSum
        Dim cComando As String = LogFechamentoDiarioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEdicao)
        Dim objComando As New SqlCommand(cComando, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> Nothing Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If DtEdicao <> Nothing Then
            With objComando
                .Parameters.Add("@DtEdicao", SqlDbType.DateTime)
                .Parameters("@DtEdicao").Value = DtEdicao
            End With
        End If
        Try
            ' The command runs once to test for DBNull, which returns 0 with no second run. When a
            ' value is present, the command runs again, and that second result is the one
            ' converted; both runs use the same parameters.
            If IsDBNull(objComando.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(objComando.ExecuteScalar, Integer)

            End If

        Catch oExcecao As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objComando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao


        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with six parameters declared but without values, for _incluir to
    ''' fill by name. For Int and DateTime the size argument has no effect, since those types are
    ''' fixed length. The last argument names the source column that a data adapter would map, which
    ''' plays no part in the direct ExecuteNonQuery.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cComando As String = LogFechamentoDiarioDALSQL._consultarSQLInsert
        Dim objComando As SqlCommand = New SqlCommand(cComando, CType(conexao, SqlConnection))
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Cd_UsuarioEdicao", SqlDbType.Int, 10, "Cd_UsuarioEdicao")
        objComando.Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")
        objComando.Parameters.Add("@Dt_FechamentoCaixa", SqlDbType.DateTime, 10, "Dt_FechamentoCaixa")
        objComando.Parameters.Add("@Dt_FechamentoFiscal", SqlDbType.DateTime, 10, "Dt_FechamentoFiscal")
        objComando.Parameters.Add("@Dt_FechamentoGerencial", SqlDbType.DateTime, 10, "Dt_FechamentoGerencial")

        Return objComando

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert command, over the update text. _alterar looks
    ''' each parameter up by name, and Parameters.Item throws for a name that was never added, so
    ''' the two lists must stay in step.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cComando As String = LogFechamentoDiarioDALSQL._consultarSQLUpdate
        Dim objComando As SqlCommand = New SqlCommand(cComando, CType(conexao, SqlConnection))
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Cd_UsuarioEdicao", SqlDbType.Int, 10, "Cd_UsuarioEdicao")
        objComando.Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")
        objComando.Parameters.Add("@Dt_FechamentoCaixa", SqlDbType.DateTime, 10, "Dt_FechamentoCaixa")
        objComando.Parameters.Add("@Dt_FechamentoFiscal", SqlDbType.DateTime, 10, "Dt_FechamentoFiscal")
        objComando.Parameters.Add("@Dt_FechamentoGerencial", SqlDbType.DateTime, 10, "Dt_FechamentoGerencial")

        Return objComando

    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text; _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As DateTime) As System.Data.Common.DbCommand
        Dim cComando As String = LogFechamentoDiarioDALSQL._consultarSQLDelete
        Dim objComando As SqlCommand = New SqlCommand(cComando, CType(conexao, SqlConnection))
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Dt_Edicao", SqlDbType.DateTime, 10, "Dt_Edicao")

        Return objComando

    End Function

End Class
