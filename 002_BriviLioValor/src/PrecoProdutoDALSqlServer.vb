' Implements the SQL Server side of the product-price data access by pairing SQL text from
' PrecoProdutoDALSQL with SqlCommand objects on the connection held by BancoDeDados. Read methods
' add only the filter parameters whose value is not the type's default, then return a reader or a
' scalar. Write methods first get a command with its parameters already declared, then fill those
' parameters by name from a PrecoProdutoBO or from key values. Every method wraps a SqlException
' in ExecuteSqlException, built from the command and the original error, so callers see which
' statement and parameters failed.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' Esta classe é a sua implementação da interface <code>IPrecoProdutoDAL</code>. Consulte a documentação dela para conhecer melhor os métodos..
''' 
''' @see IPrecoProdutoDAL
''' </summary>
Public Class PrecoProdutoDALSqlServer
    Implements IPrecoProdutoDAL

        Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal CdUsuarioUltimaEdicao As Integer = Nothing, Optional ByVal DtUltimaEdicao As DateTime = Nothing) As Common.DbDataReader Implements IPrecoProdutoDAL._consultar
            Dim strSQL As String = PrecoProdutoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdUsuarioUltimaEdicao, DtUltimaEdicao)

            Dim comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

            If CdPessoaUsuaria <> Nothing Then
                With comm
                    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                    .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
                End With
            End If

            If CdProduto <> Nothing Then
                With comm
                    .Parameters.Add("@CdProduto", SqlDbType.Int)
                    .Parameters.Item("@CdProduto").Value = CdProduto
                End With
            End If

            If CdUsuarioUltimaEdicao <> Nothing Then
                With comm
                    .Parameters.Add("@CdUsuarioUltimaEdicao", SqlDbType.Int)
                    .Parameters.Item("@CdUsuarioUltimaEdicao").Value = CdUsuarioUltimaEdicao
                End With
            End If

            ' For a DateTime, comparing with Nothing compares with DateTime.MinValue, so only a
            ' real date adds @DtUltimaEdicao.
            If DtUltimaEdicao <> Nothing Then
                With comm
                    .Parameters.Add("@DtUltimaEdicao", SqlDbType.DateTime)
                    .Parameters.Item("@DtUltimaEdicao").Value = DtUltimaEdicao
                End With
            End If

            Try
                Dim dtReader As SqlDataReader
                ' The reader is returned open and is not closed here, so the caller owns it and
                ' must close it before the connection can run another command.
                dtReader = comm.ExecuteReader()

                Return dtReader
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comm, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

    ''' <summary>
    ''' Looks up a single price by its two keys. A key of 0 is treated like a missing key, so its
    ''' parameter is not added.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Common.DbDataReader Implements IPrecoProdutoDAL._obter
        Dim strSQL As String = PrecoProdutoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With comm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Dim dtReader As SqlDataReader
            dtReader = comm.ExecuteReader()

            Return dtReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one price row. Zero codes and an unset date are written as NULL rather than as 0 or
    ''' DateTime.MinValue, so a BO with CdUsuarioUltimaEdicao = 0 stores NULL in that column.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PrecoProdutoBO As PrecoProdutoBO) Implements IPrecoProdutoDAL._incluir
        Dim comand As Common.DbCommand

        ' The returned command already declares every parameter used below, so the assignments by
        ' name depend on those names matching exactly, underscores included.
        comand = _consultarComandoIncluir(BDados.Conexao)

        With PrecoProdutoBO
            If (.CdPessoaUsuaria <> 0) Then
                comand.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comand.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdProduto <> 0) Then
                comand.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                comand.Parameters.Item("@Cd_Produto").Value = Convert.DBNull
            End If

            If (.CdUsuarioUltimaEdicao <> 0) Then
                comand.Parameters.Item("@Cd_UsuarioUltimaEdicao").Value = .CdUsuarioUltimaEdicao
            Else
                comand.Parameters.Item("@Cd_UsuarioUltimaEdicao").Value = Convert.DBNull
            End If

            If (.DtUltimaEdicao <> Nothing) Then
                comand.Parameters.Item("@Dt_UltimaEdicao").Value = .DtUltimaEdicao
            Else
                comand.Parameters.Item("@Dt_UltimaEdicao").Value = Convert.DBNull
            End If

            ' VlPreco is written as NULL only when it already holds DBNull; any other value,
            ' including zero, is stored as given.
            If (Not IsDBNull(.VlPreco)) Then
                comand.Parameters.Item("@Vl_Preco").Value = .VlPreco
            Else
                comand.Parameters.Item("@Vl_Preco").Value = Convert.DBNull
            End If

        End With

        Try
            comand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one price row with the same value-to-NULL rules as _incluir, but through the update
    ''' command, whose parameter names follow the same underscore form.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PrecoProdutoBO As PrecoProdutoBO) Implements IPrecoProdutoDAL._alterar
        Dim comand As Common.DbCommand

        comand = _consultarComandoAtualizar(BDados.Conexao)

        With PrecoProdutoBO
            If (.CdPessoaUsuaria <> 0) Then
                comand.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comand.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdProduto <> 0) Then
                comand.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                comand.Parameters.Item("@Cd_Produto").Value = Convert.DBNull
            End If

            If (.CdUsuarioUltimaEdicao <> 0) Then
                comand.Parameters.Item("@Cd_UsuarioUltimaEdicao").Value = .CdUsuarioUltimaEdicao
            Else
                comand.Parameters.Item("@Cd_UsuarioUltimaEdicao").Value = Convert.DBNull
            End If

            If (.DtUltimaEdicao <> Nothing) Then
                comand.Parameters.Item("@Dt_UltimaEdicao").Value = .DtUltimaEdicao
            Else
                comand.Parameters.Item("@Dt_UltimaEdicao").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.VlPreco)) Then
                comand.Parameters.Item("@Vl_Preco").Value = .VlPreco
            Else
                comand.Parameters.Item("@Vl_Preco").Value = Convert.DBNull
            End If

        End With

        Try
            comand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two keys. Unlike insert and update, the keys are assigned as given, so a 0 is
    ''' sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IPrecoProdutoDAL._excluir
        Dim comand As Common.DbCommand

        comand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto)

        With comand
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Cd_Produto").Value = CdProduto

        End With

        Try
            comand.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the existence query returned a value, building filters the same way as
    ''' _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IPrecoProdutoDAL._existe
        Dim strSQL As String = PrecoProdutoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With comm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' ExecuteScalar returns an Object that is converted to String here. When no row
            ' matches, it returns Nothing, and a VB string comparison treats Nothing as equal to
            ' String.Empty, so the method returns False.
            Dim retorno As String = comm.ExecuteScalar()

            ' Any non-empty result counts as existing. For example, a scalar of 3 becomes "3" and
            ' yields True.
            If (retorno <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query and converts its first column with CInt. If no row comes back, the
    ''' result is Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPrecoProdutoDAL._consultarIdentificador
        Dim strSQL As String = PrecoProdutoDALSQL._consultarSQLSelectIdentificador()

        Dim comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try

            Return CInt(comm.ExecuteScalar())

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum value for the given keys, or 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IPrecoProdutoDAL._obterNoCheckSum
        Dim strSQL As String = PrecoProdutoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto)

        Dim comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With comm
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again on the next line for the value, so
            ' two round trips reach the database. A result of 12345 passes the test and is
            ' returned as 12345 through implicit conversion to Integer.
            If (IsDBNull(comm.ExecuteScalar)) Then
                Return 0
            Else
                Return comm.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all five parameters declared by type, size and source column
    ''' but without values; _incluir assigns the values afterward.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comand As SqlCommand
        Dim strSQL As String = PrecoProdutoDALSQL._consultarSQLInsert()

        comand = New SqlCommand(strSQL, conexao)

        comand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comand.Parameters.Add("@Cd_UsuarioUltimaEdicao", SqlDbType.Int, 10, "Cd_UsuarioUltimaEdicao")
        comand.Parameters.Add("@Dt_UltimaEdicao", SqlDbType.DateTime, 10, "Dt_UltimaEdicao")
        ' The monetary parameter is declared as Decimal with size 15; precision and scale are not
        ' set here.
        comand.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")

        Return comand
    End Function

    ''' <summary>
    ''' Builds the update command with the same five parameter declarations as the insert command,
    ''' so _alterar can fill them with the same assignment code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comand As SqlCommand
        Dim strSQL As String = PrecoProdutoDALSQL._consultarSQLUpdate()

        comand = New SqlCommand(strSQL, conexao)

        comand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comand.Parameters.Add("@Cd_UsuarioUltimaEdicao", SqlDbType.Int, 10, "Cd_UsuarioUltimaEdicao")
        comand.Parameters.Add("@Dt_UltimaEdicao", SqlDbType.DateTime, 10, "Dt_UltimaEdicao")
        comand.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")

        Return comand
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. _excluir assigns their
    ''' values after the command is returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Common.DbCommand
        Dim comand As SqlCommand
        Dim strSQL As String = PrecoProdutoDALSQL._consultarSQLDelete()

        comand = New SqlCommand(strSQL, conexao)

        comand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return comand
    End Function

End Class
