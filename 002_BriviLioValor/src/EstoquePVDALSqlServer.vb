' Reads and writes stock rows keyed by five values (CdFuncionario, CdPessoaUsuaria, CdProduto,
' DtAbertura and NoSequencial) against SQL Server through the connection held in
' BancoDeDados.Conexao. Every method gets its SQL text from EstoquePVDALSQL, builds a new
' SqlCommand on that connection, binds parameters and runs it. Queries bind only the keys that are
' not zero or Nothing, while writes take every column from an EstoquePVBO and send a zero key as
' NULL. Checksum methods update and check checksums for one row or the whole table. An
' SqlException is rethrown as ExecuteSqlException, with a message built by
' ParaString.MergeSqlEParametro from the command and the error.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.Conversor

Public Class EstoquePVDALSqlServer
    Implements IEstoquePVDAL


#Region " Select's "

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever keys are supplied. A key left at
    ''' its default (0, or DateTime.MinValue for DtAbertura) is not bound, and the same values go to
    ''' _consultarSQLSelect. That builder must therefore leave out any reference to an absent key,
    ''' or SQL Server rejects the undeclared variable. The caller owns the reader and must close it.
    ''' Until then the connection cannot run another command unless it allows multiple active result
    ''' sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtAbertura As DateTime = Nothing, Optional ByVal NoSequencial As Byte = 0) As DbDataReader Implements IEstoquePVDAL._consultar
        Dim strSQL As String = EstoquePVDALSQL._consultarSQLSelect(CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        ' Zero is the "not supplied" marker, so a real key of 0 can never be used as a filter.
        If CdFuncionario <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' For a DateTime, Nothing is DateTime.MinValue. MinValue therefore means "no date filter",
        ' and it is never sent, which matters because it is below the range of SqlDbType.DateTime.
        If DtAbertura <> Nothing Then
            With cmdSQL
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        ' NoSequencial is a Byte, so it only ranges over 0 to 255. It is widened into an Int
        ' parameter, and 0 counts as absent.
        If NoSequencial <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        ' Only ExecuteReader sits inside the Try. An error while binding parameters reaches the
        ' caller unwrapped.
        Try
            Return cmdSQL.ExecuteReader
        Catch myex As SqlException
            ' The wrapper takes both the command and the original exception, so the raised error
            ' can show the SQL and its parameter values. The SqlException is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds and runs exactly like _consultar, but the keys are required arguments and the text
    ''' comes from _obterSQLSelect. Passing 0 or DateTime.MinValue still drops that key from the
    ''' bound parameters. The caller must close the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As DateTime, ByRef NoSequencial As Byte) As DbDataReader Implements IEstoquePVDAL._obter
        Dim strSQL As String = EstoquePVDALSQL._obterSQLSelect(CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        If CdFuncionario <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtAbertura <> Nothing Then
            With cmdSQL
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        If NoSequencial <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        Try
            Return cmdSQL.ExecuteReader
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


#End Region

#Region " DML's "

    ''' <summary>
    ''' Inserts one row built from EstoquePVBO using the fixed parameter set from
    ''' _consultarComandoIncluir. Every parameter that command declares is given a value here,
    ''' either the property or DBNull. A parameter added there without an assignment here would be
    ''' sent with no value, and the insert would fail.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO) Implements IEstoquePVDAL._incluir
        Dim cmdIncluir As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With EstoquePVBO
            ' Key columns use 0 (or DateTime.MinValue for DtAbertura) as "no value" and are stored
            ' as NULL. For example, a CdProduto of 0 is written as NULL, not as 0.
            If .CdFuncionario <> 0 Then
                cmdIncluir.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmdIncluir.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmdIncluir.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdIncluir.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DtAbertura <> Nothing Then
                cmdIncluir.Parameters("@Dt_Abertura").Value = .DtAbertura
            Else
                cmdIncluir.Parameters("@Dt_Abertura").Value = Convert.DBNull
            End If
            ' Flag, quantity and price columns go to NULL only when the property itself holds
            ' DBNull. A quantity of 0 is stored as 0, unlike the key columns above.
            If Not IsDBNull(.IcSincronizado) Then
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoSequencial <> 0 Then
                cmdIncluir.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                cmdIncluir.Parameters("@No_Sequencial").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAbertura) Then
                cmdIncluir.Parameters("@Qt_Abertura").Value = .QtAbertura
            Else
                cmdIncluir.Parameters("@Qt_Abertura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDevolucao) Then
                cmdIncluir.Parameters("@Qt_Devolucao").Value = .QtDevolucao
            Else
                cmdIncluir.Parameters("@Qt_Devolucao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEntrada) Then
                cmdIncluir.Parameters("@Qt_Entrada").Value = .QtEntrada
            Else
                cmdIncluir.Parameters("@Qt_Entrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento) Then
                cmdIncluir.Parameters("@Qt_Fechamento").Value = .QtFechamento
            Else
                cmdIncluir.Parameters("@Qt_Fechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotalVenda) Then
                cmdIncluir.Parameters("@Qt_TotalVenda").Value = .QtTotalVenda
            Else
                cmdIncluir.Parameters("@Qt_TotalVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaCF) Then
                cmdIncluir.Parameters("@Qt_VendaCF").Value = .QtVendaCF
            Else
                cmdIncluir.Parameters("@Qt_VendaCF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaCFCaixaControlado) Then
                cmdIncluir.Parameters("@Qt_VendaCFCaixaControlado").Value = .QtVendaCFCaixaControlado
            Else
                cmdIncluir.Parameters("@Qt_VendaCFCaixaControlado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaNF) Then
                cmdIncluir.Parameters("@Qt_VendaNF").Value = .QtVendaNF
            Else
                cmdIncluir.Parameters("@Qt_VendaNF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlPreco) Then
                cmdIncluir.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                cmdIncluir.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If
        End With

        ' The insert's affected-row count is discarded, so a statement that inserts nothing does
        ' not raise an error here.
        Try
            cmdIncluir.ExecuteNonQuery()
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row from EstoquePVBO with the same null rules as _incluir: zero keys become
    ''' NULL, and other columns become NULL only when they hold DBNull. Which row is targeted
    ''' depends on how _consultarSQLUpdate uses the five key parameters. With NULL keys, an equality
    ''' match finds no row, and no error is raised because the affected-row count is ignored.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO) Implements IEstoquePVDAL._alterar
        Dim cmdAtualizar As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With EstoquePVBO
            If .CdFuncionario <> 0 Then
                cmdAtualizar.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmdAtualizar.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmdAtualizar.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdAtualizar.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DtAbertura <> Nothing Then
                cmdAtualizar.Parameters("@Dt_Abertura").Value = .DtAbertura
            Else
                cmdAtualizar.Parameters("@Dt_Abertura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoSequencial <> 0 Then
                cmdAtualizar.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                cmdAtualizar.Parameters("@No_Sequencial").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAbertura) Then
                cmdAtualizar.Parameters("@Qt_Abertura").Value = .QtAbertura
            Else
                cmdAtualizar.Parameters("@Qt_Abertura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDevolucao) Then
                cmdAtualizar.Parameters("@Qt_Devolucao").Value = .QtDevolucao
            Else
                cmdAtualizar.Parameters("@Qt_Devolucao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEntrada) Then
                cmdAtualizar.Parameters("@Qt_Entrada").Value = .QtEntrada
            Else
                cmdAtualizar.Parameters("@Qt_Entrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtFechamento) Then
                cmdAtualizar.Parameters("@Qt_Fechamento").Value = .QtFechamento
            Else
                cmdAtualizar.Parameters("@Qt_Fechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotalVenda) Then
                cmdAtualizar.Parameters("@Qt_TotalVenda").Value = .QtTotalVenda
            Else
                cmdAtualizar.Parameters("@Qt_TotalVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaCF) Then
                cmdAtualizar.Parameters("@Qt_VendaCF").Value = .QtVendaCF
            Else
                cmdAtualizar.Parameters("@Qt_VendaCF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaCFCaixaControlado) Then
                cmdAtualizar.Parameters("@Qt_VendaCFCaixaControlado").Value = .QtVendaCFCaixaControlado
            Else
                cmdAtualizar.Parameters("@Qt_VendaCFCaixaControlado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVendaNF) Then
                cmdAtualizar.Parameters("@Qt_VendaNF").Value = .QtVendaNF
            Else
                cmdAtualizar.Parameters("@Qt_VendaNF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlPreco) Then
                cmdAtualizar.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                cmdAtualizar.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If
        End With

        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the five keys. Unlike the other methods, every key is bound as given, zero or
    ''' DateTime.MinValue included, with no DBNull substitution. The affected-row count is ignored,
    ''' so deleting a row that does not exist succeeds silently.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As DateTime, ByRef NoSequencial As Byte) Implements IEstoquePVDAL._excluir
        Dim cmdExcluir As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)

        cmdExcluir.Parameters("@Cd_Funcionario").Value = CdFuncionario
        cmdExcluir.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdExcluir.Parameters("@Cd_Produto").Value = CdProduto
        ' DateTime.MinValue passed here is sent as is, and it lies outside the range of
        ' SqlDbType.DateTime, so the call then fails when executed.
        cmdExcluir.Parameters("@Dt_Abertura").Value = DtAbertura
        cmdExcluir.Parameters("@No_Sequencial").Value = NoSequencial

        Try
            cmdExcluir.ExecuteNonQuery()
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExcluir, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the first column of the first row, converted with CStr, is a non-empty
    ''' string. If no row matches, ExecuteScalar returns Nothing, which VB string comparison treats
    ''' as equal to String.Empty, so the result is False. As in _consultar, a key is bound only when
    ''' it is not zero or Nothing.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As DateTime, ByRef NoSequencial As Byte) As Boolean Implements IEstoquePVDAL._existe
        Dim strSQL As String = EstoquePVDALSQL._existeSQLSelect(CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)
        Dim strRetorno As String

        ' For an Integer, Nothing is 0, so this test is the same zero check the other methods use.
        If CdFuncionario <> Nothing Then
            With cmdSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With cmdSQL
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtAbertura <> Nothing Then
            With cmdSQL
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        If NoSequencial <> Nothing Then
            With cmdSQL
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        Try
            strRetorno = CStr(cmdSQL.ExecuteScalar)

            ' A row whose first column holds an empty string also yields False, the same as no row
            ' at all.
            If strRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador as an Integer. An empty result
    ''' makes ExecuteScalar return Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstoquePVDAL._consultarIdentificador
        Dim strSQL As String = EstoquePVDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return CInt(cmdSQL.ExecuteScalar)
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the row picked by whichever keys are supplied, bound the
    ''' same way as in _consultar. A NULL value gives 0. No matching row also gives 0, because
    ''' CInt(Nothing) is 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As DateTime, ByRef NoSequencial As Byte) As Integer Implements IEstoquePVDAL._obterNoCheckSum
        Dim strSQL As String = EstoquePVDALSQL._obterNoCheckSumSQLSelect(CdFuncionario, CdPessoaUsuaria, CdProduto, DtAbertura, NoSequencial)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        If CdFuncionario <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdSQL
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtAbertura <> Nothing Then
            With cmdSQL
                .Parameters.Add("@DtAbertura", SqlDbType.DateTime)
                .Parameters("@DtAbertura").Value = DtAbertura
            End With
        End If

        If NoSequencial <> 0 Then
            With cmdSQL
                .Parameters.Add("@NoSequencial", SqlDbType.Int)
                .Parameters("@NoSequencial").Value = NoSequencial
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to read the value. Both runs
            ' must see the same row for the result to be consistent, and each run is a separate
            ' round trip.
            If IsDBNull(cmdSQL.ExecuteScalar) Then
                Return 0
            End If
            Return CInt(cmdSQL.ExecuteScalar)
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL for the one row named by the
    ''' five keys in EstoquePVBO, with zero keys sent as NULL. Only the keys are bound, so whatever
    ''' value the statement writes comes from the SQL text and the stored row, not from the other
    ''' properties of EstoquePVBO.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO) Implements IEstoquePVDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdAtualizar As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With EstoquePVBO
            If .CdFuncionario <> 0 Then
                cmdAtualizar.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmdAtualizar.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmdAtualizar.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdAtualizar.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DtAbertura <> Nothing Then
                cmdAtualizar.Parameters("@Dt_Abertura").Value = .DtAbertura
            Else
                cmdAtualizar.Parameters("@Dt_Abertura").Value = Convert.DBNull
            End If
            If .NoSequencial <> 0 Then
                cmdAtualizar.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                cmdAtualizar.Parameters("@No_Sequencial").Value = Convert.DBNull
            End If
        End With

        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement with no parameters. Its result is not read, so
    ''' success here only means the statement executed without error.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstoquePVDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdAtualizar As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL compares equal
    ''' to 0. The comparison is late-bound on Object, so an empty result (Nothing) also counts as 0
    ''' and yields True. Any other value yields False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstoquePVDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = EstoquePVDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        Dim bRetorno As Boolean = False

        Try
            If cmdSQL.ExecuteScalar() = 0 Then
                bRetorno = True
            End If
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try

        Return bRetorno
    End Function

    ''' <summary>
    ''' Checks the checksum of the one row named by the keys in EstoquePVBO, binding them the same
    ''' way as _atualizarCheckSumDeRegistroPAF, zero to NULL. Returns True when the scalar equals 0,
    ''' or when no row is returned because Nothing compares equal to 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoquePVBO As EstoquePVBO) As Boolean Implements IEstoquePVDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = EstoquePVDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        cmdSQL.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdSQL.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdSQL.Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
        cmdSQL.Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")

        With EstoquePVBO
            If .CdFuncionario <> 0 Then
                cmdSQL.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmdSQL.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                cmdSQL.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdSQL.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DtAbertura <> Nothing Then
                cmdSQL.Parameters("@Dt_Abertura").Value = .DtAbertura
            Else
                cmdSQL.Parameters("@Dt_Abertura").Value = Convert.DBNull
            End If
            If .NoSequencial <> 0 Then
                cmdSQL.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                cmdSQL.Parameters("@No_Sequencial").Value = Convert.DBNull
            End If
        End With

        ' Boolean variables start as False, so any scalar other than 0 leaves the result False.
        Dim bRetorno As Boolean

        Try
            If cmdSQL.ExecuteScalar() = 0 Then
                bRetorno = True
            End If
        Catch myex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, myex), myex)
        Catch ex As System.Exception
            Throw ex
        End Try

        Return bRetorno
    End Function


    ''' <summary>
    ''' Builds the insert command with one parameter per column of the row: five keys, the
    ''' synchronisation flag, eight quantities and the price. _incluir then fills every parameter by
    ''' name, so the two methods must stay in step. The size argument is ignored for the
    ''' fixed-length Int, Bit and DateTime types. The source-column names only matter if the command
    ''' is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = EstoquePVDALSQL._consultarSQLInsert()
        Dim cmdIncluir As SqlCommand
        cmdIncluir = New SqlCommand(strSQL, conexao)

        cmdIncluir.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmdIncluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdIncluir.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdIncluir.Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
        cmdIncluir.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdIncluir.Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
        cmdIncluir.Parameters.Add("@Qt_Abertura", SqlDbType.Decimal, 15, "Qt_Abertura")
        cmdIncluir.Parameters.Add("@Qt_Devolucao", SqlDbType.Decimal, 15, "Qt_Devolucao")
        cmdIncluir.Parameters.Add("@Qt_Entrada", SqlDbType.Decimal, 15, "Qt_Entrada")
        cmdIncluir.Parameters.Add("@Qt_Fechamento", SqlDbType.Decimal, 15, "Qt_Fechamento")
        cmdIncluir.Parameters.Add("@Qt_TotalVenda", SqlDbType.Decimal, 15, "Qt_TotalVenda")
        cmdIncluir.Parameters.Add("@Qt_VendaCF", SqlDbType.Decimal, 15, "Qt_VendaCF")
        cmdIncluir.Parameters.Add("@Qt_VendaCFCaixaControlado", SqlDbType.Decimal, 15, "Qt_VendaCFCaixaControlado")
        cmdIncluir.Parameters.Add("@Qt_VendaNF", SqlDbType.Decimal, 15, "Qt_VendaNF")
        cmdIncluir.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")

        Return cmdIncluir
    End Function

    ''' <summary>
    ''' Declares the same fifteen parameters as _consultarComandoIncluir, each filled by _alterar.
    ''' Any column added to one command must be added to both that command and the method that fills
    ''' it.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = EstoquePVDALSQL._consultarSQLUpdate()
        Dim cmdAtualizar As SqlCommand
        cmdAtualizar = New SqlCommand(strSQL, conexao)

        cmdAtualizar.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmdAtualizar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdAtualizar.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdAtualizar.Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
        cmdAtualizar.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdAtualizar.Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
        cmdAtualizar.Parameters.Add("@Qt_Abertura", SqlDbType.Decimal, 15, "Qt_Abertura")
        cmdAtualizar.Parameters.Add("@Qt_Devolucao", SqlDbType.Decimal, 15, "Qt_Devolucao")
        cmdAtualizar.Parameters.Add("@Qt_Entrada", SqlDbType.Decimal, 15, "Qt_Entrada")
        cmdAtualizar.Parameters.Add("@Qt_Fechamento", SqlDbType.Decimal, 15, "Qt_Fechamento")
        cmdAtualizar.Parameters.Add("@Qt_TotalVenda", SqlDbType.Decimal, 15, "Qt_TotalVenda")
        cmdAtualizar.Parameters.Add("@Qt_VendaCF", SqlDbType.Decimal, 15, "Qt_VendaCF")
        cmdAtualizar.Parameters.Add("@Qt_VendaCFCaixaControlado", SqlDbType.Decimal, 15, "Qt_VendaCFCaixaControlado")
        cmdAtualizar.Parameters.Add("@Qt_VendaNF", SqlDbType.Decimal, 15, "Qt_VendaNF")
        cmdAtualizar.Parameters.Add("@Vl_Preco", SqlDbType.Decimal, 15, "Vl_Preco")

        Return cmdAtualizar
    End Function

    ''' <summary>
    ''' Declares only the five key parameters. The key arguments are not read here, and _excluir
    ''' assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtAbertura As DateTime, ByRef NoSequencial As Byte) As DbCommand
        Dim strSQL As String = EstoquePVDALSQL._consultarSQLDelete()
        Dim cmdExcluir As SqlCommand
        cmdExcluir = New SqlCommand(strSQL, conexao)

        cmdExcluir.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmdExcluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdExcluir.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdExcluir.Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
        cmdExcluir.Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")

        Return cmdExcluir
    End Function

    ''' <summary>
    ''' Declares the five key parameters for the per-row checksum statement.
    ''' _atualizarCheckSumDeRegistroPAF then fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = EstoquePVDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cm As SqlCommand

        cm = New SqlCommand(strSQL, conexao)
        cm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cm.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cm.Parameters.Add("@Dt_Abertura", SqlDbType.DateTime, 10, "Dt_Abertura")
        cm.Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")

        Return cm
    End Function

    ''' <summary>
    ''' Builds the table-level checksum command with no parameters. The text from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must therefore reference none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = EstoquePVDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cm As SqlCommand

        cm = New SqlCommand(strSQL, conexao)

        Return cm
    End Function

#End Region

End Class
