' Implements the SQL Server side of the ISisTubulacaoDAL contract. Each method casts the
' connection held by BancoDeDados to a SqlConnection, pairs SQL text from SisTubulacaoDALSQL with
' typed parameters, and runs it as a reader, a scalar or a non-query. Query methods add a
' parameter only for a non-zero key and pass those same keys to the SQL builder. Insert, update
' and checksum writes take their values from a SisTubulacaoBO and send default-valued keys as
' NULL. Readers are returned open, so reading and closing them is left to the caller, and every
' SqlException is wrapped in an ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Every contract member is declared Private, so callers reach these methods only through an
''' ISisTubulacaoDAL reference.
''' </summary>
Public Class SisTubulacaoDALSqlServer : Implements BriviLio.Valor.ISisTubulacaoDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0) As System.Data.Common.DbDataReader Implements ISisTubulacaoDAL._consultar
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdSisTubulacao), DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        'Incluindo parametros
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdSisTubulacao <> Nothing) Then
            With sqlCmd
                ' CdSisTubulacao is a Byte (0 to 255) but is sent as Int, and that widening never
                ' loses a value.
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        Dim sqlDtPara As SqlDataReader

        Try
            ' The reader is returned still open on this connection; the caller reads and closes
            ' it, and without multiple active result sets no other command can run on the
            ' connection until it is closed.
            sqlDtPara = sqlCmd.ExecuteReader
            Return sqlDtPara

        Catch sqlEx As SqlException
            ' The text ParaString.MergeSqlEParametro builds from the command and the error is
            ' passed to ExecuteSqlException together with the original SqlException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same parameter rules as _consultar, but both keys are required arguments and the
    ''' text comes from _obterSQLSelect; passing 0 for either key still omits that key's parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As System.Data.Common.DbDataReader Implements ISisTubulacaoDAL._obter
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSisTubulacao), DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        'Incluindo parametros
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdSisTubulacao <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        Dim sqlDtPara As SqlDataReader

        Try
            sqlDtPara = sqlCmd.ExecuteReader
            Return sqlDtPara

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from SisTubulacaoBO through the nine-parameter command from
    ''' _consultarComandoIncluir, and assigns every declared parameter before ExecuteNonQuery.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO) Implements ISisTubulacaoDAL._incluir
        Dim sqlCmd As SqlClient.SqlCommand = DirectCast(_consultarComandoIncluir(BDados.Conexao), SqlClient.SqlCommand)
        With SisTubulacaoBO
            ' The three code fields are compared with Nothing, so a property equal to its type's
            ' default, such as 0 for a number, is sent as SQL NULL and not as 0.
            If (.CdPessoaUsuaria <> Nothing) Then
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdProduto <> Nothing) Then
                sqlCmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlCmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If (.CdSisTubulacao <> Nothing) Then
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If

            ' The remaining fields use IsDBNull instead, so a field becomes NULL only when it
            ' already holds DBNull; zero, False or an empty string is sent as is. Example:
            ' QtEstoque 0 is written as 0, while CdProduto 0 is written as NULL.
            If Not IsDBNull(.IcAtivo) Then
                sqlCmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                sqlCmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' @Nm_SisTubulacao is declared VarChar with size 10, so a longer name is cut to 10
            ' characters when sent.
            If Not IsDBNull(.NmSisTubulacao) Then
                sqlCmd.Parameters("@Nm_SisTubulacao").Value = .NmSisTubulacao
            Else
                sqlCmd.Parameters("@Nm_SisTubulacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtDiferenca) Then
                sqlCmd.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                sqlCmd.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                sqlCmd.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                sqlCmd.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoqueInicial) Then
                sqlCmd.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                sqlCmd.Parameters("@Qt_EstoqueInicial").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so this method reports nothing about how many
            ' rows changed.
            sqlCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, including default keys sent as NULL,
    ''' over the command from _consultarComandoAtualizar. A change to either mapping needs the same
    ''' change in the other to keep the two consistent.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO) Implements ISisTubulacaoDAL._alterar
        Dim sqlCmd As SqlClient.SqlCommand = DirectCast(_consultarComandoAtualizar(BDados.Conexao), SqlClient.SqlCommand)
        With SisTubulacaoBO
            If (.CdPessoaUsuaria <> Nothing) Then
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdProduto <> Nothing) Then
                sqlCmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                sqlCmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If (.CdSisTubulacao <> Nothing) Then
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If

            ' Only a field that already holds DBNull is written as NULL; every other value,
            ' including zero, is sent unchanged.
            If Not IsDBNull(.IcAtivo) Then
                sqlCmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                sqlCmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NmSisTubulacao) Then
                sqlCmd.Parameters("@Nm_SisTubulacao").Value = .NmSisTubulacao
            Else
                sqlCmd.Parameters("@Nm_SisTubulacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtDiferenca) Then
                sqlCmd.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                sqlCmd.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                sqlCmd.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                sqlCmd.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoqueInicial) Then
                sqlCmd.Parameters("@Qt_EstoqueInicial").Value = .QtEstoqueInicial
            Else
                sqlCmd.Parameters("@Qt_EstoqueInicial").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so an update that touches no row completes
            ' without error.
            sqlCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes through the two key parameters declared by _consultarComandoExcluir over
    ''' _consultarSQLDelete.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) Implements ISisTubulacaoDAL._excluir
        Dim sqlCmd As SqlClient.SqlCommand = DirectCast(_consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSisTubulacao), SqlClient.SqlCommand)
        With sqlCmd
            ' Unlike insert and update, both keys are assigned directly, so a zero key is sent as
            ' 0 rather than as NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_SisTubulacao").Value = CdSisTubulacao
        End With

        Try
            sqlCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns anything: the first column of the first row is
    ''' converted with CStr, and any non-empty text counts as found.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As Boolean Implements ISisTubulacaoDAL._existe
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSisTubulacao), DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        'Incluindo parametros
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdSisTubulacao <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        Dim resultado As String

        Try
            ' With no rows ExecuteScalar gives Nothing, and CStr(Nothing) compares equal to
            ' String.Empty in Visual Basic, so the result is False. A NULL in that column arrives
            ' as DBNull, which CStr cannot convert, so an InvalidCastException reaches the generic
            ' catch. Example: a value 3 becomes "3" and yields True.
            resultado = CStr(sqlCmd.ExecuteScalar)

            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer from the parameterless text of _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISisTubulacaoDAL._consultarIdentificador
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._consultarSQLSelectIdentificador(), DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            ' CInt turns Nothing (no row) into 0. A DBNull cannot be converted and throws, and a
            ' value outside the Integer range throws an OverflowException.
            Return CInt(sqlCmd.ExecuteScalar)
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one integer for a key pair, and a zero key adds no parameter, as in _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As Integer Implements ISisTubulacaoDAL._obterNoCheckSum
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSisTubulacao), DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        'Incluindo parametros
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdSisTubulacao <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        Try
            ' The query runs twice, once to test for NULL and once to convert. A NULL result gives
            ' 0, and an absent row also gives 0 because IsDBNull(Nothing) is False and
            ' CInt(Nothing) is 0.
            If IsDBNull(sqlCmd.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(sqlCmd.ExecuteScalar)
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the record-level checksum statement from _obterComandoCheckSumDeRegistroPAF for the
    ''' BO's two keys; no other BO field is sent.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO) Implements ISisTubulacaoDAL._atualizarCheckSumDeRegistroPAF
        Dim sqlCmd As SqlClient.SqlCommand = DirectCast(_obterComandoCheckSumDeRegistroPAF(BDados.Conexao), SqlClient.SqlCommand)

        With SisTubulacaoBO
            ' As in _incluir, a key equal to its type's default is sent as NULL.
            If (.CdPessoaUsuaria <> Nothing) Then
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdSisTubulacao <> Nothing) Then
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
        End With

        Try
            sqlCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISisTubulacaoDAL._atualizarCheckSumDeTabelaPAF
        Dim sqlCmd As SqlClient.SqlCommand = DirectCast(_obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao), SqlClient.SqlCommand)
        Try
            sqlCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0, and
    ''' False for any other value. existeDivergencia starts as False, so the non-zero path needs no
    ''' Else.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISisTubulacaoDAL._validarCheckSumDeTabelaPAF
        Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SisTubulacaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        Dim existeDivergencia As Boolean = False
        Try
            ' The Object result is compared with the number 0 through late binding, which requires
            ' Option Strict Off.
            If sqlCmd.ExecuteScalar = 0 Then
                existeDivergencia = True
            End If
            Return existeDivergencia
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Record-level counterpart of _validarCheckSumDeTabelaPAF: it declares the two key parameters
    ''' itself, fills them from the BO with default keys as NULL, and returns True only when the
    ''' scalar is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SisTubulacaoBO As SisTubulacaoBO) As Boolean Implements ISisTubulacaoDAL._validarCheckSumDeRegistroPAF
        Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(SisTubulacaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' This variable is left uninitialised, but a Boolean defaults to False, so a non-zero
        ' result returns False.
        Dim existeDivergencia As Boolean
        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        With SisTubulacaoBO
            If (.CdPessoaUsuaria <> Nothing) Then
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdSisTubulacao <> Nothing) Then
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                sqlCmd.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
        End With
        Try
            If sqlCmd.ExecuteScalar = 0 Then
                existeDivergencia = True
            End If
            Return existeDivergencia
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for one user and date. The SQL text takes no arguments, so it is the
    ''' same on every call, while each parameter is added only when its value is set.
    ''' </summary>
    Private Function _conciliacaoEstoqueSisTubulacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtConciliacao As Date) As System.Data.Common.DbDataReader Implements ISisTubulacaoDAL._conciliacaoEstoqueSisTubulacao
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._conciliacaoEstoqueSisTubulacaoSQL(), DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Nothing for a Date is 1 January of year 1, so that default date adds no @DtConciliacao
        ' parameter, just as a CdPessoaUsuaria of 0 adds no @CdPessoaUsuaria.
        If (DtConciliacao <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If
        Dim sqlDtPara As SqlDataReader
        Try
            sqlDtPara = sqlCmd.ExecuteReader
            Return sqlDtPara
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _sistemasDeTubulacaoDoProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtLmc As Date, Optional ByVal CdSisTubulacao As Integer = 0) As DbDataReader Implements ISisTubulacaoDAL._sistemasDeTubulacaoDoProduto
        Dim sqlCmd As New SqlClient.SqlCommand(SisTubulacaoDALSQL._sistemasDeTubulacaoDoProdutoSQL(CdSisTubulacao), DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If (CdPessoaUsuaria <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProduto <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' The date is sent as SqlDbType.Date, so any time part of DtLmc is dropped, and the
        ' default date adds no parameter.
        If (DtLmc <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@DtLmc", SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        If (CdSisTubulacao <> Nothing) Then
            With sqlCmd
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If
        Dim sqlDtPara As SqlDataReader
        Try
            sqlDtPara = sqlCmd.ExecuteReader
            Return sqlDtPara
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT command with all nine parameters declared but without values; _incluir
    ''' sets every value before execution, so a parameter added here must also be filled there.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comand As String = SisTubulacaoDALSQL._consultarSQLInsert

        Dim sqlCmd As New SqlClient.SqlCommand(comand, DirectCast(conexao, SqlClient.SqlConnection))

        ' These placeholders use underscores (@Cd_PessoaUsuaria), unlike the @CdPessoaUsuaria
        ' style of the query methods, and each must match the name in the SQL text it is paired
        ' with.
        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sqlCmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        ' Size has no effect on fixed-length types such as Bit, Int and Float; the fourth argument
        ' names each parameter's source column.
        sqlCmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        sqlCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlCmd.Parameters.Add("@Nm_SisTubulacao", SqlDbType.VarChar, 10, "Nm_SisTubulacao")
        sqlCmd.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        ' Qt_Estoque is declared Decimal, while the other two quantities are Float, so only it is
        ' sent as an exact decimal.
        sqlCmd.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        sqlCmd.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Float, 15, "Qt_EstoqueInicial")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' Declares the same nine parameters as the INSERT command, over _consultarSQLUpdate; their
    ''' names must match the placeholders in that text and the assignments in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comand As String = SisTubulacaoDALSQL._consultarSQLUpdate

        Dim sqlCmd As New SqlClient.SqlCommand(comand, DirectCast(conexao, SqlClient.SqlConnection))

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sqlCmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        sqlCmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        sqlCmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlCmd.Parameters.Add("@Nm_SisTubulacao", SqlDbType.VarChar, 10, "Nm_SisTubulacao")
        sqlCmd.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        sqlCmd.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        sqlCmd.Parameters.Add("@Qt_EstoqueInicial", SqlDbType.Float, 15, "Qt_EstoqueInicial")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for _consultarSQLDelete, and _excluir assigns their
    ''' values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdSisTubulacao As Byte) As System.Data.Common.DbCommand
        Dim comand As String = SisTubulacaoDALSQL._consultarSQLDelete

        Dim sqlCmd As New SqlClient.SqlCommand(comand, DirectCast(conexao, SqlClient.SqlConnection))

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' Declares the two key parameters for the record checksum statement; both start without a
    ''' value, and _atualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comand As String = SisTubulacaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(comand, DirectCast(conexao, SqlClient.SqlConnection))

        sqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")

        Return sqlCmd
    End Function

    ''' <summary>
    ''' The table-wide checksum statement takes no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim comand As String = SisTubulacaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Return New SqlClient.SqlCommand(comand, DirectCast(conexao, SqlClient.SqlConnection))
    End Function

End Class
