' Reads and writes supplier product links in SQL Server, implementing IProdutoFornecedorDAL with
' SqlClient commands on the connection held by a BancoDeDados. All SQL text comes from
' ProdutoFornecedorDALSQL. The DataServer region binds values and executes; the Comandos region
' builds the insert, update, delete and checksum commands, declaring their parameters without
' values. Rows are addressed by supplier, user person and the supplier's product code, and the
' checksum methods refresh or check a per-row or per-table checksum. Each SqlException is rethrown
' as ExecuteSqlException built from Conversor.ParaString.MergeSqlEParametro over the failing
' command.
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' The members are Private but implement interface members, so callers reach them only through an
''' IProdutoFornecedorDAL reference.
''' </summary>
Public Class ProdutoFornecedorDALSqlServer
    Implements IProdutoFornecedorDAL

#Region "DataServer"
    ''' <summary>
    ''' Runs a filtered select and hands back an open data reader; every filter is optional, and a
    ''' zero or blank value means that filter is not applied.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdFornecedor As Integer = 0, _
                                                      Optional CdOperacao As Integer = 0, _
                                                      Optional CdPessoaUsuaria As Integer = 0, _
                                                      Optional CdProduto As Integer = 0, _
                                                      Optional CdProdutoFornecedor As String = "") As Common.DbDataReader Implements IProdutoFornecedorDAL._consultar
        ' The same filter values go to the SQL builder and to the parameter checks below, so the
        ' placeholders in the text must match exactly the parameters added here.
        Dim sql As String = ProdutoFornecedorDALSQL._consultarSQLSelect(CdFornecedor, CdOperacao, CdPessoaUsuaria, CdProduto, CdProdutoFornecedor)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' For an Integer, comparing with Nothing compares with 0. With CdFornecedor = 0 and
        ' CdProduto = 5, only @CdProduto is added.
        If CdFornecedor <> Nothing Then
            With comando
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If CdOperacao <> Nothing Then
            With comando
                .Parameters.Add("@CdOperacao", SqlDbType.Int)
                .Parameters("@CdOperacao").Value = CdOperacao
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With comando
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' Trim is called on the code, so it must not be Nothing; a code of only spaces counts as
        ' absent.
        If CdProdutoFornecedor.Trim <> "" Then
            With comando
                .Parameters.Add("@CdProdutoFornecedor", SqlDbType.VarChar)
                .Parameters("@CdProdutoFornecedor").Value = CdProdutoFornecedor
            End With
        End If

        Try
            ' The reader is returned open and still tied to BDados.Conexao; the caller must close
            ' it before running another command on that connection.
            Dim result As SqlClient.SqlDataReader = comando.ExecuteReader()
            Return result
        Catch ex As SqlClient.SqlException
            ' The original SqlException is passed as the inner exception, so the server error
            ' stays available to callers.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches the row or rows for a supplier, user person and product code as an open reader,
    ''' skipping any key that is zero or blank in the same way as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, _
                                                  ByRef CdProdutoFornecedor As String) As Common.DbDataReader Implements IProdutoFornecedorDAL._obter
        Dim sql As String = ProdutoFornecedorDALSQL._obterSQLSelect(CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdFornecedor <> Nothing Then
            With comando
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProdutoFornecedor.Trim <> "" Then
            With comando
                .Parameters.Add("@CdProdutoFornecedor", SqlDbType.VarChar)
                .Parameters("@CdProdutoFornecedor").Value = CdProdutoFornecedor
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object, using a new command from _consultarComandoIncluir
    ''' on each call, so no parameter values carry over between inserts.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO) Implements IProdutoFornecedorDAL._incluir
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ProdutoFornecedorBO
            ' An Integer used as a condition is True when nonzero, so a supplier of 0 is written
            ' as DBNull and any other value is written as is.
            If (.CdFornecedor) Then
                comando.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                comando.Parameters("@Cd_Fornecedor").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdOperacao) Then
                comando.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                comando.Parameters("@Cd_Operacao").Value = System.Convert.DBNull
            End If
            ' A user person of 0 is stored as NULL rather than as 0.
            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdProduto) Then
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                comando.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            ' Only the exact empty string becomes NULL; a code of spaces is written unchanged.
            If .CdProdutoFornecedor <> String.Empty Then
                comando.Parameters("@Cd_ProdutoFornecedor").Value = .CdProdutoFornecedor
            Else
                comando.Parameters("@Cd_ProdutoFornecedor").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxConversao) Then
                comando.Parameters("@Tx_Conversao").Value = .TxConversao
            Else
                comando.Parameters("@Tx_Conversao").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The caller controls any transaction around this write, because the command only uses
            ' the connection it is given.
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row with the same seven bindings as _incluir, including the same zero-to-NULL
    ''' rules. Which row changes depends on the text from _consultarSQLUpdate, where the key
    ''' parameters must appear.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO) Implements IProdutoFornecedorDAL._alterar
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ProdutoFornecedorBO
            If (.CdFornecedor) Then
                comando.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                comando.Parameters("@Cd_Fornecedor").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdOperacao) Then
                comando.Parameters("@Cd_Operacao").Value = .CdOperacao
            Else
                comando.Parameters("@Cd_Operacao").Value = System.Convert.DBNull
            End If
            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdProduto) Then
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                comando.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            If .CdProdutoFornecedor <> String.Empty Then
                comando.Parameters("@Cd_ProdutoFornecedor").Value = .CdProdutoFornecedor
            Else
                comando.Parameters("@Cd_ProdutoFornecedor").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxConversao) Then
                comando.Parameters("@Tx_Conversao").Value = .TxConversao
            Else
                comando.Parameters("@Tx_Conversao").Value = System.Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by supplier, user person and product code, assigning the values exactly as passed,
    ''' so a 0 key is sent as 0, not as NULL as the insert and checksum methods do.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) Implements IProdutoFornecedorDAL._excluir
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
        comando.Parameters("@Cd_Fornecedor").Value = CdFornecedor
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_ProdutoFornecedor").Value = CdProdutoFornecedor
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a row exists for the given keys by running a scalar query and treating any
    ''' non-empty text result as found.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, _
                                                   ByRef CdProdutoFornecedor As String) As Boolean Implements IProdutoFornecedorDAL._existe
        Dim sql As String = ProdutoFornecedorDALSQL._existeSQLSelect(CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdFornecedor <> Nothing Then
            With comando
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProdutoFornecedor.Trim <> "" Then
            With comando
                .Parameters.Add("@CdProdutoFornecedor", SqlDbType.VarChar)
                .Parameters("@CdProdutoFornecedor").Value = CdProdutoFornecedor
            End With
        End If

        Try
            ' ExecuteScalar gives Nothing when the query returns no rows, and assigning that to a
            ' String leaves Nothing.
            Dim resultado As String = comando.ExecuteScalar()
            ' In Visual Basic string comparison, Nothing equals String.Empty, so no row gives
            ' False; a result such as "7" gives True.
            If resultado <> String.Empty Then : Return True
            Else : Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from the identifier query, converted implicitly to Integer; a query
    ''' with no rows yields Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoFornecedorDAL._consultarIdentificador
        Dim sql As String = ProdutoFornecedorDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one row, applying the same zero-or-blank rules for keys as the
    ''' other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdFornecedor As Integer,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef CdProdutoFornecedor As String) As Integer Implements IProdutoFornecedorDAL._obterNoCheckSum

        Dim sql As String = ProdutoFornecedorDALSQL._obterNoCheckSumSQLSelect(CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdFornecedor <> Nothing Then
            With comando
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProdutoFornecedor.Trim <> "" Then
            With comando
                .Parameters.Add("@CdProdutoFornecedor", SqlDbType.VarChar)
                .Parameters("@CdProdutoFornecedor").Value = CdProdutoFornecedor
            End With
        End If

        Try
            ' A NULL checksum in the database comes back as DBNull and is reported as 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the checksum of one row, matched by its three keys; a zero key or empty code is
    ''' sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO) Implements IProdutoFornecedorDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ProdutoFornecedorBO
            If Not (.CdFornecedor = Nothing) Then
                comando.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                comando.Parameters("@Cd_Fornecedor").Value = System.Convert.DBNull
            End If
            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProdutoFornecedor <> String.Empty Then
                comando.Parameters("@Cd_ProdutoFornecedor").Value = .CdProdutoFornecedor
            Else
                comando.Parameters("@Cd_ProdutoFornecedor").Value = System.Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the checksum for the whole table in a single statement with no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProdutoFornecedorDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table checksum: the query must return a number, and only 0 counts as valid. A
    ''' result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProdutoFornecedorDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ProdutoFornecedorDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim resultado As Boolean = False

        Try
            ' The scalar goes through an implicit numeric comparison here, so the query has to
            ' return a value that converts to a number.
            If comando.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum. Parameters are added here with AddWithValue, which infers their
    ''' types from the values, instead of coming from a prepared command in the Comandos region.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO) As Boolean Implements IProdutoFornecedorDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ProdutoFornecedorDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim resultado As Boolean
        With ProdutoFornecedorBO
            ' Zero keys and an empty code are sent as DBNull, as the checksum update does.
            If Not (.CdFornecedor = Nothing) Then
                comando.Parameters.AddWithValue("@Cd_Fornecedor", .CdFornecedor)
            Else
                comando.Parameters.AddWithValue("@Cd_Fornecedor", System.Convert.DBNull)
            End If
            If Not (.CdPessoaUsuaria = Nothing) Then
                comando.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            Else
                comando.Parameters.AddWithValue("@Cd_PessoaUsuaria", System.Convert.DBNull)
            End If
            If .CdProdutoFornecedor <> String.Empty Then
                comando.Parameters.AddWithValue("@Cd_ProdutoFornecedor", .CdProdutoFornecedor)
            Else
                comando.Parameters.AddWithValue("@Cd_ProdutoFornecedor", System.Convert.DBNull)
            End If
        End With
        Try
            ' A result of 0 sets True. Any other value leaves resultado at its Boolean default of
            ' False.
            If comando.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Comandos"
    ''' <summary>
    ''' Builds the insert command with all seven parameters declared but unset; _incluir assigns
    ''' every value before executing. The last argument of each Add is the source column name used
    ''' when a data adapter fills the parameter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ProdutoFornecedorDALSQL._consultarSQLInsert()
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        comando.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' With a declared size of 60, SqlParameter sends at most 60 characters of the product
        ' code.
        comando.Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 60, "Cd_ProdutoFornecedor")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same seven parameters as the insert command, so the two
    ''' binding blocks in _alterar and _incluir must stay in step with these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ProdutoFornecedorDALSQL._consultarSQLUpdate()
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        comando.Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 60, "Cd_ProdutoFornecedor")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the three key parameters; the key arguments are not read
    ''' here, and _excluir sets the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdFornecedor As Integer, _
                                                            ByRef CdPessoaUsuaria As Integer, _
                                                            ByRef CdProdutoFornecedor As String) As Common.DbCommand
        Dim sql As String = ProdutoFornecedorDALSQL._consultarSQLDelete()
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 60, "Cd_ProdutoFornecedor")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the per-row checksum update with the three key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ProdutoFornecedorDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 60, "Cd_ProdutoFornecedor")
        Return comando
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update in a command that declares no parameters, so its SQL
    ''' text must not contain any placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ProdutoFornecedorDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        Return comando
    End Function
#End Region

End Class
