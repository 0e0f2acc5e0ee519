' Runs reads, inserts, updates, deletes and existence checks for warehouse stock rows on SQL
' Server, keyed by almoxarifado, user, product and movement date. Each method takes its SQL text
' from EstoqueAlmoxarifadoDALSQL, binds values to a SqlCommand on the connection held by
' BancoDeDados, and executes it. SqlException is wrapped in ExecuteSqlException, with a message
' merged from the command and the error. The filter methods and the insert, update and delete
' paths use different parameter names (@CdAlmoxarifado against @Cd_Almoxarifado). Each SQL text
' must use the names its own method binds.
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class EstoqueAlmoxarifadoDALSqlServer
    Implements IEstoqueAlmoxarifadoDAL

#Region "Persistencia"
#Region "Consultar"
    ''' <summary>
    ''' Every filter is optional, and the default value (0 for the Int32 keys, the default Date)
    ''' means "no filter". The same values go to both the SQL builder and the parameter checks
    ''' below, so the text it returns must reference only the parameters that end up added.
    ''' </summary>
    Private Function _consultar(ByRef BDados            As BancoDeDados _
                               , Optional ByVal CdAlmoxarifado      As Int32 = Nothing _
                               , Optional ByVal CdPessoaUsuaria     As Int32 = Nothing _
                               , Optional ByVal CdProduto           As Int32 = Nothing _
                               , Optional ByVal DtMovimento         As Date = Nothing _
                               ) As DbDataReader Implements IEstoqueAlmoxarifadoDAL._consultar
        Dim sql As String = EstoqueAlmoxarifadoDALSQL._consultarSQLSelect(CdAlmoxarifado _
                                                                         , CdPessoaUsuaria _
                                                                         , CdProduto _
                                                                         , DtMovimento _
                                                                         )
        ' The command is bound to whatever connection BDados holds. This method neither opens nor
        ' closes it, so the connection must already be open and owned by the caller.
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' A key of 0 is treated as absent and adds no parameter. For example, CdProduto = 0 leaves
        ' @CdProduto undeclared, so the SQL must not mention it in that case.
        If Not (CdAlmoxarifado = Nothing) Then comando.Parameters.Add("@CdAlmoxarifado", SqlDbType.Int).Value = CdAlmoxarifado
        If Not (CdPessoaUsuaria = Nothing) Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If Not (CdProduto = Nothing) Then comando.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        If Not (DtMovimento = Nothing) Then comando.Parameters.Add("@DtMovimento", SqlDbType.DateTime).Value = DtMovimento

        Try
            ' The open reader is returned to the caller, who must read and close it. Until then
            ' the connection is busy with this reader.
            Return comando.ExecuteReader()

        Catch SqlEx As SqlException
            ' Only SqlException is translated. The merged message carries the command details
            ' alongside the server error, and the original exception stays as the inner one.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            ' Any other exception, such as an invalid connection state, goes to the caller without
            ' wrapping.
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Takes the same four keys as _consultar but through a different SQL builder. The same rule of
    ''' 0 or default date meaning "not bound" applies, so a partially filled key yields a wider
    ''' query.
    ''' </summary>
    Private Function _obter(ByRef BDados            As BancoDeDados _
    , ByRef CdAlmoxarifado      As Int32 _
    , ByRef CdPessoaUsuaria     As Int32 _
    , ByRef CdProduto           As Int32 _
    , ByRef DtMovimento         As Date _
    ) As DbDataReader Implements IEstoqueAlmoxarifadoDAL._obter
        Dim sql As String = EstoqueAlmoxarifadoDALSQL._obterSQLSelect(CdAlmoxarifado _
                                                                     , CdPessoaUsuaria _
                                                                     , CdProduto _
                                                                     , DtMovimento _
                                                                     )
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If Not (CdAlmoxarifado = Nothing) Then comando.Parameters.Add("@CdAlmoxarifado", SqlDbType.Int).Value = CdAlmoxarifado
        If Not (CdPessoaUsuaria = Nothing) Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If Not (CdProduto = Nothing) Then comando.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        ' The date is bound as SqlDbType.DateTime. A date that is set but earlier than that type's
        ' range makes execution fail, which surfaces as ExecuteSqlException.
        If Not (DtMovimento = Nothing) Then comando.Parameters.Add("@DtMovimento", SqlDbType.DateTime).Value = DtMovimento

        Try
            Return comando.ExecuteReader()

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from the business object's fields. Key fields that are 0 or the default date
    ''' are written as NULL rather than as 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO) Implements IEstoqueAlmoxarifadoDAL._incluir
        ' The helper declares all nine named parameters in advance. Each lookup by name below must
        ' match those names exactly, or the parameter indexer throws before anything executes.
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With EstoqueAlmoxarifadoBO
            ' For the keys, "empty" means equal to the type's default. A real code of 0 therefore
            ' cannot be stored and always becomes NULL.
            If Not (.CdAlmoxarifado = Nothing) Then
                comando.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                comando.Parameters("@Cd_Almoxarifado").Value = Convert.DBNull
            End If

            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not (.CdProduto = Nothing) Then
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If Not (.DtMovimento = Nothing) Then
                comando.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                comando.Parameters("@Dt_Movimento").Value = Convert.DBNull
            End If

            ' Non-key fields are tested with IsDBNull instead. A DBNull value is passed through as
            ' DBNull, and any other value, including 0 or False, is sent as is.
            If Not (IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEntradas)) Then
                comando.Parameters("@Qt_Entradas").Value = .QtEntradas
            Else
                comando.Parameters("@Qt_Entradas").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoqueFinal)) Then
                comando.Parameters("@Qt_EstoqueFinal").Value = .QtEstoqueFinal
            Else
                comando.Parameters("@Qt_EstoqueFinal").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoqueInicial)) Then
                comando.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                comando.Parameters("@Qt_EstoqueInicial").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtSaidas)) Then
                comando.Parameters("@Qt_Saidas").Value = .QtSaidas
            Else
                comando.Parameters("@Qt_Saidas").Value = Convert.DBNull
            End If
        End With

        Try
            ' The number of affected rows is discarded, so an insert that writes nothing raises no
            ' error here.
            comando.ExecuteNonQuery()

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region "Alterar"
    ''' <summary>
    ''' Mirrors _incluir with the update command. Every one of the nine parameters is set on each
    ''' call, so columns whose values are empty are updated to NULL rather than left untouched.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO) Implements IEstoqueAlmoxarifadoDAL._alterar
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With EstoqueAlmoxarifadoBO
            ' When a key is 0 or the default date it is bound as NULL. If the update SQL uses
            ' these keys in its WHERE clause, a NULL comparison matches no row.
            If Not (.CdAlmoxarifado = Nothing) Then
                comando.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                comando.Parameters("@Cd_Almoxarifado").Value = Convert.DBNull
            End If

            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not (.CdProduto = Nothing) Then
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If Not (.DtMovimento = Nothing) Then
                comando.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                comando.Parameters("@Dt_Movimento").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEntradas)) Then
                comando.Parameters("@Qt_Entradas").Value = .QtEntradas
            Else
                comando.Parameters("@Qt_Entradas").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoqueFinal)) Then
                comando.Parameters("@Qt_EstoqueFinal").Value = .QtEstoqueFinal
            Else
                comando.Parameters("@Qt_EstoqueFinal").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtEstoqueInicial)) Then
                comando.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                comando.Parameters("@Qt_EstoqueInicial").Value = Convert.DBNull
            End If

            If Not (IsDBNull(.QtSaidas)) Then
                comando.Parameters("@Qt_Saidas").Value = .QtSaidas
            Else
                comando.Parameters("@Qt_Saidas").Value = Convert.DBNull
            End If
        End With

        Try
            ' Affected rows are not checked: updating a key that does not exist completes
            ' silently.
            comando.ExecuteNonQuery()

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes the row identified by the four keys. Unlike the other methods, the keys are bound
    ''' even when they are 0 or the default date.
    ''' </summary>
    Private Sub _excluir(ByRef BDados            As BancoDeDados _
    , ByRef CdAlmoxarifado                       As Int32 _
    , ByRef CdPessoaUsuaria                      As Int32 _
    , ByRef CdProduto                            As Int32 _
    , ByRef DtMovimento                          As Date _
    ) Implements IEstoqueAlmoxarifadoDAL._excluir

        ' The key arguments are passed along, but the helper uses them only in its signature. The
        ' actual values are assigned just below.
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao _
                                                           , CdAlmoxarifado _
                                                           , CdPessoaUsuaria _
                                                           , CdProduto _
                                                           , DtMovimento _
                                                           )

        ' Values are assigned directly, with no conversion to NULL. For example, CdProduto = 0 is
        ' sent as the literal 0.
        comando.Parameters("@Cd_Almoxarifado").Value = CdAlmoxarifado
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_Produto").Value = CdProduto
        comando.Parameters("@Dt_Movimento").Value = DtMovimento

        Try
            ' The affected-row count is ignored, so deleting a missing row is not reported.
            comando.ExecuteNonQuery()

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether a row matching the given keys exists, judged by the first column of the
    ''' first row the existence query returns.
    ''' </summary>
    Private Function _existe(ByRef BDados            As BancoDeDados _
    , ByRef CdAlmoxarifado      As Int32 _
    , ByRef CdPessoaUsuaria     As Int32 _
    , ByRef CdProduto           As Int32 _
    , ByRef DtMovimento         As Date _
    ) As Boolean Implements IEstoqueAlmoxarifadoDAL._existe
        Dim sql As String = EstoqueAlmoxarifadoDALSQL._existeSQLSelect(CdAlmoxarifado _
                                                                      , CdPessoaUsuaria _
                                                                      , CdProduto _
                                                                      , DtMovimento _
                                                                      )
        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim sqlReturn As String

        If Not (CdAlmoxarifado = Nothing) Then comando.Parameters.Add("@CdAlmoxarifado", SqlDbType.Int).Value = CdAlmoxarifado
        If Not (CdPessoaUsuaria = Nothing) Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If Not (CdProduto = Nothing) Then comando.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        If Not (DtMovimento = Nothing) Then comando.Parameters.Add("@DtMovimento", SqlDbType.DateTime).Value = DtMovimento

        Try
            ' ExecuteScalar yields Nothing when the query returns no rows. CType turns that into a
            ' Nothing String.
            sqlReturn = CType(comando.ExecuteScalar(), String)

            ' In Visual Basic a Nothing String equals String.Empty, so "no rows" returns False.
            ' Any non-empty value, for example a scalar 1 converted to "1", returns True.
            If Not (sqlReturn = String.Empty) Then
                Return True
            Else
                Return False
            End If

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Returns the single integer produced by the identifier query. The query takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IEstoqueAlmoxarifadoDAL._consultarIdentificador
        Dim sql As String = EstoqueAlmoxarifadoDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        Try
            ' CType requires a value convertible to Int32. A NULL or non-numeric result makes this
            ' line throw, and that error is not a SqlException, so it is rethrown unwrapped.
            Return CType(comando.ExecuteScalar(), Int32)

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function
#End Region

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns the integer produced by the checksum query for the given keys, with 0 standing for
    ''' "no value". Filters follow the same 0 or default-date rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados            As BancoDeDados _
    , ByRef CdAlmoxarifado      As Int32 _
    , ByRef CdPessoaUsuaria     As Int32 _
    , ByRef CdProduto           As Int32 _
    , ByRef DtMovimento         As Date _
    ) As Int32 Implements IEstoqueAlmoxarifadoDAL._obterNoCheckSum
        Dim sql As String = EstoqueAlmoxarifadoDALSQL._obterNoCheckSumSQLSelect(CdAlmoxarifado _
                                                                               , CdPessoaUsuaria _
                                                                               , CdProduto _
                                                                               , DtMovimento _
                                                                               )
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If Not (CdAlmoxarifado = Nothing) Then comando.Parameters.Add("@CdAlmoxarifado", SqlDbType.Int).Value = CdAlmoxarifado
        If Not (CdPessoaUsuaria = Nothing) Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If Not (CdProduto = Nothing) Then comando.Parameters.Add("@CdProduto", SqlDbType.Int).Value = CdProduto
        If Not (DtMovimento = Nothing) Then comando.Parameters.Add("@DtMovimento", SqlDbType.DateTime).Value = DtMovimento

        Try
            ' The first ExecuteScalar only tests for DBNull. When the result is not NULL, the
            ' query runs a second time to read the value, so both executions must be allowed on
            ' the connection.
            If IsDBNull(comando.ExecuteScalar()) Then
                ' A NULL aggregate becomes 0. When no rows come back, ExecuteScalar returns
                ' Nothing, which is not DBNull, and CType(Nothing, Int32) also gives 0.
                Return 0
            Else
                Return CType(comando.ExecuteScalar(), Int32)
            End If

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comando, SqlEx), SqlEx)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region
#End Region

#Region "Funções auxiliares"

    ''' <summary>
    ''' Builds the insert command with all nine parameters declared but no values. The callers fill
    ''' every one of them before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql      As String = EstoqueAlmoxarifadoDALSQL._consultarSQLInsert()
        ' SqlCommand needs a SqlConnection, so the DbConnection passed in must actually be one, or
        ' the implicit conversion fails at run time.
        Dim comando  As New SqlCommand(sql, conexao)

        ' The third argument is a size, which SqlClient ignores for fixed-length types such as
        ' Int, DateTime and Bit. The fourth names the source column used when the command serves a
        ' data adapter.
        comando.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The decimal parameters get a size of 15 but no precision or scale. Those are left for
        ' SqlClient to infer from the value.
        comando.Parameters.Add("@Qt_Entradas", SqlDbType.Decimal, 15, "Qt_Entradas")
        comando.Parameters.Add("@Qt_EstoqueFinal", SqlDbType.Decimal, 15, "Qt_EstoqueFinal")
        comando.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
        comando.Parameters.Add("@Qt_Saidas", SqlDbType.Decimal, 15, "Qt_Saidas")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same nine parameters as the insert helper, in the same order. A column added to
    ''' the table must be added to both helpers and to both fill blocks in _incluir and _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql      As String = EstoqueAlmoxarifadoDALSQL._consultarSQLUpdate()
        Dim comando  As New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Qt_Entradas", SqlDbType.Decimal, 15, "Qt_Entradas")
        comando.Parameters.Add("@Qt_EstoqueFinal", SqlDbType.Decimal, 15, "Qt_EstoqueFinal")
        comando.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Decimal, 15, "Qt_EstoqueInicial")
        comando.Parameters.Add("@Qt_Saidas", SqlDbType.Decimal, 15, "Qt_Saidas")

        Return comando
    End Function

    ''' <summary>
    ''' Declares only the four key parameters for the delete command. The key arguments are accepted
    ''' but not read here, and _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdAlmoxarifado As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtMovimento As Date) As DbCommand
        Dim sql      As String = EstoqueAlmoxarifadoDALSQL._consultarSQLDelete()
        Dim comando  As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")

        Return comando
    End Function

#End Region

End Class
