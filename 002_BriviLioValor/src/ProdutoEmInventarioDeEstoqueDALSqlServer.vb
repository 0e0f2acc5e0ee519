' Reads and writes product rows of a stock inventory count (keyed by inventory, user and product
' codes) in SQL Server, using SqlClient commands whose SQL text comes from
' ProdutoEmInventarioDeEstoqueDALSQL. Private builder functions create parameterized commands for
' insert, update, delete and the PAF checksum statements. The interface methods fill the parameter
' values from a ProdutoEmInventarioDeEstoqueBO or from key arguments, then run the command on
' BDados.Conexao. Query methods add a key parameter only when that key is non-zero. Every method
' that runs a command wraps a SqlException in ExecuteSqlException and keeps the original as its
' inner exception.
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every interface member is declared Private, so callers reach these methods only through an
''' IProdutoEmInventarioDeEstoqueDAL reference. Each command casts the connection to
''' SqlClient.SqlConnection, so passing any other DbConnection type raises InvalidCastException when
''' the command is built.
''' </summary>
Public Class ProdutoEmInventarioDeEstoqueDALSqlServer
    Implements IProdutoEmInventarioDeEstoqueDAL

    ''' <summary>
    ''' Builds the insert command with one parameter per column and no values; _incluir assigns
    ''' every value afterwards. The fourth argument of each Add is the SourceColumn, which only
    ''' matters if the command is bound to a DataTable, since values here are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim _cmd As SqlClient.SqlCommand
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._consultarSQLInsert()
        _cmd = New SqlClient.SqlCommand(_sql, CType(conexao, SqlClient.SqlConnection))
        ' These parameter names use underscores (@Cd_InventarioDeEstoque), unlike the query
        ' methods below (@CdInventarioDeEstoque), and each set must match the placeholders in the
        ' SQL text it is paired with.
        _cmd.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        _cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _cmd.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
        _cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        _cmd.Parameters.Add("@Qt_Diferenca", System.Data.SqlDbType.Decimal, 15, "Qt_Diferenca")
        _cmd.Parameters.Add("@Qt_EstoqueFisico", System.Data.SqlDbType.Decimal, 15, "Qt_EstoqueFisico")
        _cmd.Parameters.Add("@Qt_EstoqueSistema", System.Data.SqlDbType.Decimal, 15, "Qt_EstoqueSistema")

        Return _cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim _cmd As SqlClient.SqlCommand
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._consultarSQLUpdate()
        _cmd = New SqlClient.SqlCommand(_sql, CType(conexao, SqlClient.SqlConnection))
        _cmd.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        _cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _cmd.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
        _cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        _cmd.Parameters.Add("@Qt_Diferenca", System.Data.SqlDbType.Decimal, 15, "Qt_Diferenca")
        _cmd.Parameters.Add("@Qt_EstoqueFisico", System.Data.SqlDbType.Decimal, 15, "Qt_EstoqueFisico")
        _cmd.Parameters.Add("@Qt_EstoqueSistema", System.Data.SqlDbType.Decimal, 15, "Qt_EstoqueSistema")
        _cmd.Parameters.Add("@Cd_Kardex", System.Data.SqlDbType.Int, 10, "Cd_Kardex")

        Return _cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters only. _excluir assigns their values
    ''' after this function returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, _
        ByRef CdInventarioDeEstoque As Integer, _
        ByRef CdPessoaUsuaria As Integer, _
        ByRef CdProduto As Integer) As Data.Common.DbCommand

        Dim _cmd As SqlClient.SqlCommand
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._consultarSQLDelete()
        _cmd = New SqlClient.SqlCommand(_sql, CType(conexao, SqlClient.SqlConnection))
        _cmd.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        _cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _cmd.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")

        Return _cmd
    End Function

    ''' <summary>
    ''' Command for the per-row checksum statement, keyed by the same three codes.
    ''' _atualizarCheckSumDeRegistroPAF fills in the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim _cmd As SqlClient.SqlCommand
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        _cmd = New SqlClient.SqlCommand(_sql, CType(conexao, SqlClient.SqlConnection))
        _cmd.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        _cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _cmd.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")

        Return _cmd
    End Function

    ''' <summary>
    ''' The table-level checksum statement takes no parameters, so the command is returned exactly
    ''' as constructed.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim _cmd As Data.Common.DbCommand
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        _cmd = New SqlClient.SqlCommand(_sql, CType(conexao, SqlClient.SqlConnection))

        Return _cmd
    End Function

#Region "Comandos de consulta"
    ''' <summary>
    ''' Returns an open data reader over the rows that match the given codes. Integer Nothing is 0
    ''' in Visual Basic, so an omitted code and a code of 0 are the same thing. _consultarSQLSelect
    ''' receives 0 for it, and no parameter is added for it. The caller owns the returned reader and
    ''' must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
        Optional ByVal CdInventarioDeEstoque As Integer = Nothing, _
        Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
        Optional ByVal CdProduto As Integer = Nothing) As Data.Common.DbDataReader Implements IProdutoEmInventarioDeEstoqueDAL._consultar
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._consultarSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
        ' The connection comes from BDados and is used as given. This method neither opens nor
        ' closes it, so it must already be open when ExecuteReader runs.
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim dr As SqlClient.SqlDataReader

        ' Example: CdInventarioDeEstoque = 5, CdPessoaUsuaria = 0, CdProduto = 12 adds only
        ' @CdInventarioDeEstoque and @CdProduto. These names, without underscores, must match what
        ' _consultarSQLSelect writes for non-zero codes.
        If CdInventarioDeEstoque <> Nothing Then
            With _cmd
                .Parameters.Add("@CdInventarioDeEstoque", System.Data.SqlDbType.Int)
                .Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With _cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With _cmd
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            dr = _cmd.ExecuteReader()
            Return dr

        Catch exc As SqlClient.SqlException
            ' The ExecuteSqlException message is built by ParaString.MergeSqlEParametro from the
            ' failing command and the error, and the SqlException is kept as the inner exception.
            ' Other exception types are rethrown as they are. The same pair of handlers follows
            ' every execution below.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar but uses _obterSQLSelect. A code of 0 still adds no
    ''' parameter, and the caller must close the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbDataReader Implements IProdutoEmInventarioDeEstoqueDAL._obter
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._obterSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim dr As SqlClient.SqlDataReader

        If CdInventarioDeEstoque <> Nothing Then
            With _cmd
                .Parameters.Add("@CdInventarioDeEstoque", System.Data.SqlDbType.Int)
                .Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With _cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With _cmd
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            dr = _cmd.ExecuteReader()
            Return dr

        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the BO. A key code of 0 (Integer Nothing) is sent as DBNull. Example:
    ''' CdPessoaUsuaria = 0 stores NULL in Cd_PessoaUsuaria, not 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) Implements IProdutoEmInventarioDeEstoqueDAL._incluir
        Dim _cmd As System.Data.Common.DbCommand
        ' The builder only declares the parameters. Every branch below must set a value, because
        ' the parameter is looked up by name and a misspelled name throws when it is indexed.
        _cmd = _consultarComandoIncluir(BDados.Conexao)
        With ProdutoEmInventarioDeEstoqueBO
            If .CdInventarioDeEstoque <> Nothing Then
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
            Else
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                _cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                _cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' For the flag and the quantity columns, a property that holds DBNull.Value is sent as
            ' DBNull, and any other value, including 0 or False, is sent unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                _cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferenca) Then
                _cmd.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                _cmd.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueFisico) Then
                _cmd.Parameters("@Qt_EstoqueFisico").Value = .QtEstoqueFisico
            Else
                _cmd.Parameters("@Qt_EstoqueFisico").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueSistema) Then
                _cmd.Parameters("@Qt_EstoqueSistema").Value = .QtEstoqueSistema
            Else
                _cmd.Parameters("@Qt_EstoqueSistema").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count from ExecuteNonQuery is discarded, so an insert that writes
        ' nothing completes without an error from this method.
        Try
            _cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row from the BO. The key codes and CdKardex follow the same rule as the insert:
    ''' 0 becomes DBNull. Unlike _incluir, this method also sends CdKardex.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) Implements IProdutoEmInventarioDeEstoqueDAL._alterar
        Dim _cmd As System.Data.Common.DbCommand
        _cmd = _consultarComandoAtualizar(BDados.Conexao)
        With ProdutoEmInventarioDeEstoqueBO
            If .CdInventarioDeEstoque <> Nothing Then
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
            Else
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                _cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                _cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' Example: a BO whose CdKardex is 0 sends NULL for @Cd_Kardex, while a BO with
            ' CdKardex = 7 sends 7.
            If .CdKardex <> Nothing Then
                _cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                _cmd.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferenca) Then
                _cmd.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                _cmd.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueFisico) Then
                _cmd.Parameters("@Qt_EstoqueFisico").Value = .QtEstoqueFisico
            Else
                _cmd.Parameters("@Qt_EstoqueFisico").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueSistema) Then
                _cmd.Parameters("@Qt_EstoqueSistema").Value = .QtEstoqueSistema
            Else
                _cmd.Parameters("@Qt_EstoqueSistema").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count is not checked, so an update whose keys match no row returns
        ' normally.
        Try
            _cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three codes. Unlike the other methods, the values are assigned without any
    ''' zero test, so a code of 0 is sent as 0 rather than as DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IProdutoEmInventarioDeEstoqueDAL._excluir
        Dim _cmd As System.Data.Common.DbCommand
        _cmd = _consultarComandoExcluir(BDados.Conexao, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
        _cmd.Parameters("@Cd_InventarioDeEstoque").Value = CdInventarioDeEstoque
        _cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        _cmd.Parameters("@Cd_Produto").Value = CdProduto

        Try
            _cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a value for the given codes, with the same
    ''' zero-code parameter rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
        ByRef CdInventarioDeEstoque As Integer, _
        ByRef CdPessoaUsuaria As Integer, _
        ByRef CdProduto As Integer) As Boolean Implements IProdutoEmInventarioDeEstoqueDAL._existe
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._existeSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        Dim result As String

        If CdInventarioDeEstoque <> Nothing Then
            With _cmd
                .Parameters.Add("@CdInventarioDeEstoque", System.Data.SqlDbType.Int)
                .Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With _cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With _cmd
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing, which CStr turns into a string equal to
            ' String.Empty, so the result is False. Any non-empty value, such as 1 becoming "1",
            ' gives True.
            result = CStr(_cmd.ExecuteScalar())
            If result <> String.Empty Then
                Return True
            End If
            Return False

        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Returns the identifier query's first column of the first row as an Integer. CInt(Nothing) is
    ''' 0, so a query that returns no row reads as 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoEmInventarioDeEstoqueDAL._consultarIdentificador
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._consultarSQLSelectIdentificador()
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return CInt(_cmd.ExecuteScalar())
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one row, adding key parameters by the same zero-code
    ''' rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
        ByRef CdInventarioDeEstoque As Integer, _
        ByRef CdPessoaUsuaria As Integer, _
        ByRef CdProduto As Integer) As Integer Implements IProdutoEmInventarioDeEstoqueDAL._obterNoCheckSum
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._obterNoCheckSumSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)

        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        If CdInventarioDeEstoque <> Nothing Then
            With _cmd
                .Parameters.Add("@CdInventarioDeEstoque", System.Data.SqlDbType.Int)
                .Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With _cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With _cmd
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The scalar query runs twice: once to test for DBNull, which returns Integer Nothing
            ' (0), and once more to read the value. With no row, ExecuteScalar returns Nothing,
            ' which is not DBNull, but CInt(Nothing) is also 0. A NULL column and a missing row
            ' therefore both give 0.
            If IsDBNull(_cmd.ExecuteScalar()) Then
                Return Nothing
            End If
            Return CInt(_cmd.ExecuteScalar())
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-row checksum statement for the BO's three codes. A code of 0 is sent as DBNull,
    ''' as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) Implements IProdutoEmInventarioDeEstoqueDAL._atualizarCheckSumDeRegistroPAF

        Dim _cmd As System.Data.Common.DbCommand
        _cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ProdutoEmInventarioDeEstoqueBO
            If .CdInventarioDeEstoque <> Nothing Then
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
            Else
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                _cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                _cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

        End With

        Try
            _cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement. It takes no values from the caller, so it depends
    ''' only on the rows already stored.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProdutoEmInventarioDeEstoqueDAL._atualizarCheckSumDeTabelaPAF
        Dim _cmd As System.Data.Common.DbCommand
        _cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            _cmd.ExecuteNonQuery()
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar compares equal to 0. The comparison is
    ''' late-bound on the Object that ExecuteScalar returns. Example: a result of 0 gives True, and
    ''' a result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProdutoEmInventarioDeEstoqueDAL._validarCheckSumDeTabelaPAF
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))

        Dim _result As Boolean = False
        Try
            If _cmd.ExecuteScalar() = 0 Then
                _result = True
            End If
            Return _result

        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    ''' <summary>
    ''' Runs the same kind of test for one row, keyed by the BO's codes.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) As Boolean Implements IProdutoEmInventarioDeEstoqueDAL._validarCheckSumDeRegistroPAF
        Dim _sql As String
        _sql = ProdutoEmInventarioDeEstoqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _cmd As New SqlClient.SqlCommand(_sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        _cmd.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        _cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _cmd.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")

        With ProdutoEmInventarioDeEstoqueBO
            ' A code of 0 leaves its parameter with no value assigned, rather than DBNull as in
            ' _atualizarCheckSumDeRegistroPAF. The parameters themselves always exist because they
            ' were added above.
            If .CdInventarioDeEstoque <> Nothing Then
                _cmd.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .CdProduto <> Nothing Then
                _cmd.Parameters("@Cd_Produto").Value = .CdProduto
            End If

        End With

        ' _result starts at False, so only a scalar equal to 0 sets it to True. Any other value
        ' leaves it False.
        Dim _result As Boolean
        Try
            If _cmd.ExecuteScalar() = 0 Then
                _result = True
            End If
            Return _result

        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, exc), exc)
        Catch exc As Exception
            Throw exc
        End Try

    End Function

#End Region

End Class
