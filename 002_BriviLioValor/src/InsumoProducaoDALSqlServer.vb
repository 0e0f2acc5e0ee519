' Implements the SQL Server side of IInsumoProducaoDAL for records keyed by the triple
' CdPessoaUsuaria, CdProduto and CdProdutoInsumo, taking all SQL text from InsumoProducaoDALSQL.
' Each interface method builds a SqlCommand on the connection held by BancoDeDados, binds the key
' values and runs the command as a reader, a scalar or a non-query. Insert, update and delete take
' their commands from the helpers in the second region, which declare the parameters that the
' caller then fills in. Any SqlException is rethrown as ExecuteSqlException with text built from
' the command and the error, and other exceptions pass up unchanged.
Imports System.Data.SqlClient
Imports System.Data.Common

Public Class InsumoProducaoDALSqlServer
    Implements IInsumoProducaoDAL

#Region "Métodos de interface"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProdutoInsumo As Integer = 0) As DbDataReader Implements IInsumoProducaoDAL._consultar
        Dim sql = InsumoProducaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        If CdProdutoInsumo <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoInsumo", SqlDbType.Int)
                .Parameters.Item("@CdProdutoInsumo").Value = CdProdutoInsumo
            End With
        End If
        ' Only SqlException is wrapped, so only SQL errors gain the command text and parameters. A
        ' bare Throw keeps the original stack trace for every other exception.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same binding rule as _consultar, but all three keys are required arguments; a key
    ''' of 0 still gets no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As DbDataReader Implements IInsumoProducaoDAL._obter
        Dim sql = InsumoProducaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        If CdProdutoInsumo <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoInsumo", SqlDbType.Int)
                .Parameters.Item("@CdProdutoInsumo").Value = CdProdutoInsumo
            End With
        End If
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef InsumoProducaoBO As InsumoProducaoBO) Implements IInsumoProducaoDAL._incluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        ' A key property equal to 0 is written as DBNull, so a product code of 0 is stored as NULL
        ' rather than 0. The two non-key values are sent as DBNull only when they already hold
        ' DBNull.
        With InsumoProducaoBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                cmd.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters.Item("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdProdutoInsumo <> Nothing Then
                cmd.Parameters.Item("@Cd_ProdutoInsumo").Value = .CdProdutoInsumo
            Else
                cmd.Parameters.Item("@Cd_ProdutoInsumo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters.Item("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters.Item("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With
        ' No result is read, so success means only that the statement ran without raising a
        ' SqlException.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the update command the same way _incluir fills the insert command, with the same
    ''' zero-to-DBNull rule for keys. Which row changes depends on how the SQL from
    ''' _consultarSQLUpdate uses the three key parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef InsumoProducaoBO As InsumoProducaoBO) Implements IInsumoProducaoDAL._alterar
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With InsumoProducaoBO
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                cmd.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters.Item("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdProdutoInsumo <> Nothing Then
                cmd.Parameters.Item("@Cd_ProdutoInsumo").Value = .CdProdutoInsumo
            Else
                cmd.Parameters.Item("@Cd_ProdutoInsumo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters.Item("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters.Item("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Binds the keys directly, without the zero-to-DBNull mapping used by _incluir, so a key of 0
    ''' is sent as the value 0. The keys also go to _consultarComandoExcluir, which only declares
    ''' the parameters.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) Implements IInsumoProducaoDAL._excluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Item("@Cd_Produto").Value = CdProduto
        cmd.Parameters.Item("@Cd_ProdutoInsumo").Value = CdProdutoInsumo
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As Boolean Implements IInsumoProducaoDAL._existe
        Dim sql = InsumoProducaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        If CdProdutoInsumo <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoInsumo", SqlDbType.Int)
                .Parameters.Item("@CdProdutoInsumo").Value = CdProdutoInsumo
            End With
        End If
        ' ExecuteScalar returns Nothing when the query yields no row. Converted to String, that
        ' Nothing compares equal to String.Empty in Visual Basic, so the result is False. A first
        ' column holding, for example, 1 becomes "1" and gives True.
        Dim resultado As String
        Try
            resultado = cmd.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, converted implicitly to Integer. When the query
    ''' returns no row, the Nothing result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IInsumoProducaoDAL._consultarIdentificador
        Dim sql = InsumoProducaoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Binds the keys with the same nonzero rule as _consultar and returns a single Integer taken
    ''' from the query built by _obterNoCheckSumSQLSelect.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As Integer Implements IInsumoProducaoDAL._obterNoCheckSum
        Dim sql = InsumoProducaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        Dim cmd = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        If CdProdutoInsumo <> Nothing Then
            With cmd
                .Parameters.Add("@CdProdutoInsumo", SqlDbType.Int)
                .Parameters.Item("@CdProdutoInsumo").Value = CdProdutoInsumo
            End With
        End If
        Try
            ' The query runs once to test for DBNull and a second time to produce the returned
            ' value. A DBNull result returns False, which converts to the Integer 0. With no row
            ' at all, IsDBNull(Nothing) is False, and the Nothing from the second run also
            ' converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then Return False
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region


#Region "Métodos auxiliares"
    ''' <summary>
    ''' Declares the five parameters the insert SQL uses, and _incluir looks them up by these exact
    ''' strings, so renaming one here needs the same change there. The fourth argument sets each
    ''' parameter's source column; _incluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql = InsumoProducaoDALSQL._consultarSQLInsert()
        Dim cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_ProdutoInsumo", SqlDbType.Int, 10, "Cd_ProdutoInsumo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert command, for the SQL from
    ''' _consultarSQLUpdate; _alterar depends on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql = InsumoProducaoDALSQL._consultarSQLUpdate()
        Dim cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_ProdutoInsumo", SqlDbType.Int, 10, "Cd_ProdutoInsumo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. The key arguments are not read here, and _excluir
    ''' sets their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As DbCommand
        Dim sql = InsumoProducaoDALSQL._consultarSQLDelete()
        Dim cmd = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_ProdutoInsumo", SqlDbType.Int, 10, "Cd_ProdutoInsumo")
        Return cmd
    End Function

#End Region

End Class
