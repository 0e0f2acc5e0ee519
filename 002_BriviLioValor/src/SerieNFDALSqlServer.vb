' Reads, checks, inserts, updates and deletes series records in SQL Server, and refreshes and
' validates their checksums. Records are keyed by a person-user code and a series code. Each
' method takes its SQL text from SerieNFDALSQL, builds a SqlCommand on the connection held by
' BancoDeDados, binds parameters and runs the command. Write paths work in two steps: a private
' builder declares the parameters, then the calling method fills in their values from SerieNFBO.
' Every method turns a SqlException into an ExecuteSqlException, so callers see one error type for
' database failures.
Imports System
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Classe com a implementacao para o SqlServer do DAL de serieNF.
''' </summary>

Public Class SerieNFDALSqlServer
    Implements ISerieNFDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match the optional filters; a zero argument leaves
    ''' that filter out. The caller owns the reader and must close it, because a connection without
    ''' multiple active result sets cannot run another command while a reader is open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSerie As Byte = 0) As System.Data.Common.DbDataReader Implements _
        ISerieNFDAL._consultar
        ' The SQL text is built from the same two arguments, so it must mention @CdPessoaUsuaria
        ' and @CdSerie exactly when they are nonzero; SQL Server rejects a placeholder that has no
        ' matching parameter.
        Dim sqlSelect As String = SerieNFDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdSerie)

        ' The cast requires BDados.Conexao to be a SqlConnection, and that connection must already
        ' be open for ExecuteReader to succeed.
        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        ' Example: CdPessoaUsuaria = 5 with CdSerie = 0 adds only @CdPessoaUsuaria, so the rows
        ' are filtered by user alone.
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSerie <> 0 Then
            With sqlComando
                ' The Byte series code is sent as an Int parameter, and every Byte value from 1 to
                ' 255 fits.
                .Parameters.Add("@CdSerie", SqlDbType.Int)
                .Parameters.Item("@CdSerie").Value = CdSerie
            End With
        End If

        Try
            Dim resultado As SqlDataReader
            resultado = sqlComando.ExecuteReader()
            ' The reader goes back to the caller still open; closing it is left to the caller.
            _consultar = resultado
        Catch bdExcept As SqlException

            ' SQL Server errors become an ExecuteSqlException whose message
            ' ParaString.MergeSqlEParametro builds from the command and the error; the original
            ' SqlException stays as the inner exception, so its number and text are kept.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            ' Any other failure, such as a connection that is not open, is rethrown as the same
            ' exception object.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter scheme as _consultar, with its text from _obterSQLSelect; a zero key
    ''' drops its parameter instead of matching zero. The ByRef arguments are only read and are
    ''' never assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSerie As Byte) As System.Data.Common.DbDataReader Implements _
        ISerieNFDAL._obter
        Dim sqlSelect As String = SerieNFDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSerie)

        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSerie <> 0 Then
            With sqlComando
                .Parameters.Add("@CdSerie", SqlDbType.Int)
                .Parameters.Item("@CdSerie").Value = CdSerie
            End With
        End If

        Try
            Dim resultado As SqlDataReader
            resultado = sqlComando.ExecuteReader()
            _obter = resultado
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from SerieNFBO. The command comes from _consultarComandoIncluir with all
    ''' twelve parameters declared but empty, and each one is given a value below, because SQL
    ''' Server rejects a text command whose parameter has no value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO) Implements _
       ISerieNFDAL._incluir
        Dim sqlComando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With SerieNFBO
            ' Comparing a numeric property with Nothing tests it against its default, so a code of
            ' 0 is stored as NULL and not as 0.
            If Not (.CdPessoaUsuaria = Nothing) Then
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not (.CdSerie = Nothing) Then
                sqlComando.Parameters.Item("@Cd_Serie").Value = .CdSerie
            Else
                sqlComando.Parameters.Item("@Cd_Serie").Value = Convert.DBNull
            End If
            ' IsDBNull is True only for DBNull.Value, so a flag is written as NULL only when the
            ' business object holds DBNull; any other value, False included, goes to the Bit
            ' parameter unchanged.
            If Not (IsDBNull(.IcObrigatorioDigPessoa)) Then
                sqlComando.Parameters.Item("@Ic_ObrigatorioDigPessoa").Value = .IcObrigatorioDigPessoa
            Else
                sqlComando.Parameters.Item("@Ic_ObrigatorioDigPessoa").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirCompra)) Then
                sqlComando.Parameters.Item("@Ic_PermitirCompra").Value = .IcPermitirCompra
            Else
                sqlComando.Parameters.Item("@Ic_PermitirCompra").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirDevolucoes)) Then
                sqlComando.Parameters.Item("@Ic_PermitirDevolucoes").Value = .IcPermitirDevolucoes
            Else
                sqlComando.Parameters.Item("@Ic_PermitirDevolucoes").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirOutrasSaidas)) Then
                sqlComando.Parameters.Item("@Ic_PermitirOutrasSaidas").Value = .IcPermitirOutrasSaidas
            Else
                sqlComando.Parameters.Item("@Ic_PermitirOutrasSaidas").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirVenda)) Then
                sqlComando.Parameters.Item("@Ic_PermitirVenda").Value = .IcPermitirVenda
            Else
                sqlComando.Parameters.Item("@Ic_PermitirVenda").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                sqlComando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcUtilizado)) Then
                sqlComando.Parameters.Item("@Ic_Utilizado").Value = .IcUtilizado
            Else
                sqlComando.Parameters.Item("@Ic_Utilizado").Value = Convert.DBNull
            End If
            ' A Nothing name becomes NULL, while an empty string is sent as an empty string.
            If Not (.NmSerie Is Nothing) Then
                sqlComando.Parameters.Item("@Nm_Serie").Value = .NmSerie
            Else
                sqlComando.Parameters.Item("@Nm_Serie").Value = Convert.DBNull
            End If
            ' Both type codes follow the same DBNull-only rule as the flags.
            If Not (IsDBNull(.TpEmissao)) Then
                sqlComando.Parameters.Item("@Tp_Emissao").Value = .TpEmissao
            Else
                sqlComando.Parameters.Item("@Tp_Emissao").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.TpNumeracao)) Then
                sqlComando.Parameters.Item("@Tp_Numeracao").Value = .TpNumeracao
            Else
                sqlComando.Parameters.Item("@Tp_Numeracao").Value = Convert.DBNull
            End If
        End With

        Try
            ' The count of affected rows is discarded, so failures reach the caller only as
            ' exceptions.
            sqlComando.ExecuteNonQuery()
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row with the same field mapping as _incluir, using the command from
    ''' _consultarComandoAtualizar. The key codes are bound like every other column, so a zero key
    ''' becomes NULL here as well.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO) Implements _
      ISerieNFDAL._alterar
        Dim sqlComando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With SerieNFBO
            If Not (.CdPessoaUsuaria = Nothing) Then
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not (.CdSerie = Nothing) Then
                sqlComando.Parameters.Item("@Cd_Serie").Value = .CdSerie
            Else
                sqlComando.Parameters.Item("@Cd_Serie").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcObrigatorioDigPessoa)) Then
                sqlComando.Parameters.Item("@Ic_ObrigatorioDigPessoa").Value = .IcObrigatorioDigPessoa
            Else
                sqlComando.Parameters.Item("@Ic_ObrigatorioDigPessoa").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirCompra)) Then
                sqlComando.Parameters.Item("@Ic_PermitirCompra").Value = .IcPermitirCompra
            Else
                sqlComando.Parameters.Item("@Ic_PermitirCompra").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirDevolucoes)) Then
                sqlComando.Parameters.Item("@Ic_PermitirDevolucoes").Value = .IcPermitirDevolucoes
            Else
                sqlComando.Parameters.Item("@Ic_PermitirDevolucoes").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirOutrasSaidas)) Then
                sqlComando.Parameters.Item("@Ic_PermitirOutrasSaidas").Value = .IcPermitirOutrasSaidas
            Else
                sqlComando.Parameters.Item("@Ic_PermitirOutrasSaidas").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcPermitirVenda)) Then
                sqlComando.Parameters.Item("@Ic_PermitirVenda").Value = .IcPermitirVenda
            Else
                sqlComando.Parameters.Item("@Ic_PermitirVenda").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                sqlComando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcUtilizado)) Then
                sqlComando.Parameters.Item("@Ic_Utilizado").Value = .IcUtilizado
            Else
                sqlComando.Parameters.Item("@Ic_Utilizado").Value = Convert.DBNull
            End If
            If Not (.NmSerie Is Nothing) Then
                sqlComando.Parameters.Item("@Nm_Serie").Value = .NmSerie
            Else
                sqlComando.Parameters.Item("@Nm_Serie").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.TpEmissao)) Then
                sqlComando.Parameters.Item("@Tp_Emissao").Value = .TpEmissao
            Else
                sqlComando.Parameters.Item("@Tp_Emissao").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.TpNumeracao)) Then
                sqlComando.Parameters.Item("@Tp_Numeracao").Value = .TpNumeracao
            Else
                sqlComando.Parameters.Item("@Tp_Numeracao").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so this method does not itself report a key
            ' that matched no row.
            sqlComando.ExecuteNonQuery()
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two key codes. Unlike the insert and update methods, it assigns the codes
    ''' directly, so a zero code is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSerie As Byte) Implements _
       ISerieNFDAL._excluir
        ' The builder does not read the key arguments; their values are set on the next two lines.
        Dim sqlComando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSerie)
        sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        sqlComando.Parameters.Item("@Cd_Serie").Value = CdSerie

        Try
            sqlComando.ExecuteNonQuery()
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the existence query with the same optional-filter scheme and reports whether the first
    ''' column of the first row holds a nonempty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSerie As Byte) As Boolean Implements _
        ISerieNFDAL._existe
        Dim sqlSelect As String = SerieNFDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSerie)
        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSerie <> 0 Then
            With sqlComando
                .Parameters.Add("@CdSerie", SqlDbType.Int)
                .Parameters.Item("@CdSerie").Value = CdSerie
            End With
        End If

        Dim resultado As String

        Try
            ' ExecuteScalar yields the first column of the first row, converted here to String.
            ' With no row it returns Nothing, and Visual Basic treats a Nothing string as equal to
            ' String.Empty, so the result is False; a value such as 7 becomes "7" and gives True.
            resultado = sqlComando.ExecuteScalar()
            If resultado <> String.Empty Then
                _existe = True
            Else
                _existe = False
            End If
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query, which takes no parameters, and returns its scalar as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements _
        ISerieNFDAL._consultarIdentificador
        Dim sqlSelectIdentificador As String = SerieNFDALSQL._consultarSQLSelectIdentificador()

        Dim sqlComandoIdentificador As New SqlCommand(sqlSelectIdentificador, CType(BDados.Conexao, SqlConnection))
        Dim identificador As Integer

        Try
            ' The Object from ExecuteScalar is converted implicitly to Integer; a Nothing result,
            ' when no row comes back, converts to 0.
            identificador = sqlComandoIdentificador.ExecuteScalar()
            Return (identificador)
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComandoIdentificador, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for the keys, or 0 when the query yields NULL, using the same
    ''' optional-filter scheme as the read methods.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSerie As Byte) As Integer Implements _
        ISerieNFDAL._obterNoCheckSum
        Dim sqlSelect As String = SerieNFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSerie)

        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSerie <> 0 Then
            With sqlComando
                .Parameters.Add("@CdSerie", SqlDbType.Int)
                .Parameters.Item("@CdSerie").Value = CdSerie
            End With
        End If

        Try
            ' The query runs twice, once to test for NULL and once to read the value, so the
            ' number returned comes from the second run. When no row matches, ExecuteScalar
            ' returns Nothing, which is not DBNull, and the Integer conversion then also gives 0.
            If IsDBNull(sqlComando.ExecuteScalar) Then
                Return 0
            Else
                Dim resultado As Integer
                resultado = sqlComando.ExecuteScalar
                Return resultado
            End If
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the record checksum command from _obterComandoCheckSumDeRegistroPAF for one series.
    ''' Only the object's two codes are read, and zero codes become NULL as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO) Implements _
    ISerieNFDAL._atualizarCheckSumDeRegistroPAF
        Dim sqlComando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With SerieNFBO
            If Not (.CdPessoaUsuaria = Nothing) Then
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not (.CdSerie = Nothing) Then
                sqlComando.Parameters.Item("@Cd_Serie").Value = .CdSerie
            Else
                sqlComando.Parameters.Item("@Cd_Serie").Value = Convert.DBNull
            End If
        End With

        Try
            sqlComando.ExecuteNonQuery()
        Catch bdExcept As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum command, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements _
        ISerieNFDAL._atualizarCheckSumDeTabelaPAF
        Dim sqlComando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            sqlComando.ExecuteNonQuery()
        Catch bdExcept As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements _
        ISerieNFDAL._validarCheckSumDeTabelaPAF
        Dim sqlSelect As String = SerieNFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean = False
        Try
            ' ExecuteScalar returns Object, so the comparison with 0 is resolved at run time
            ' against whatever numeric type the query yields.
            If sqlComando.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch bdExcept As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies the same zero-means-valid rule as the table check to a single record, which the
    ''' object's two codes select.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SerieNFBO As SerieNFBO) As Boolean Implements _
        ISerieNFDAL._validarCheckSumDeRegistroPAF
        Dim sqlSelect As String = SerieNFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        ' Starts as False, so any nonzero scalar makes the method return False.
        Dim bLiberado As Boolean

        Dim sqlComando As New SqlCommand(sqlSelect, CType(BDados.Conexao, SqlConnection))
        ' The parameters are declared here directly instead of through a builder; the fourth
        ' argument names a source column, which only data-adapter updates read.
        sqlComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlComando.Parameters.Add("@Cd_Serie", SqlDbType.Int, 10, "Cd_Serie")
        With SerieNFBO
            If Not (.CdPessoaUsuaria = Nothing) Then
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not (.CdSerie = Nothing) Then
                sqlComando.Parameters.Item("@Cd_Serie").Value = .CdSerie
            Else
                sqlComando.Parameters.Item("@Cd_Serie").Value = Convert.DBNull
            End If
        End With

        Try
            If sqlComando.ExecuteScalar = 0 Then
                bLiberado = True
            End If
            Return bLiberado
        Catch bdExcept As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, bdExcept), bdExcept)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Retorna um comando de insercao cadastrando os valores default.
    ''' </summary>
    ''' <returns>Objeto SqlCommand</returns>
    ''' <remarks>Antes de executar, sera necessario popular os valores default no parameters.Item("@NmCampo").Value = 0</remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Parameter names use the underscore form, such as @Cd_Serie, unlike the @CdSerie names of
        ' the select methods, and they must match the placeholders in the insert text.
        Dim sqlInsert As String = SerieNFDALSQL._consultarSQLInsert()
        Dim sqlComando As New SqlCommand(sqlInsert, CType(conexao, SqlConnection))
        With sqlComando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Serie", SqlDbType.Int, 10, "Cd_Serie")
            ' The Bit parameters carry a size of 6, but size has no effect on fixed-length types
            ' such as Bit.
            .Parameters.Add("@Ic_ObrigatorioDigPessoa", SqlDbType.Bit, 6, "Ic_ObrigatorioDigPessoa")
            .Parameters.Add("@Ic_PermitirCompra", SqlDbType.Bit, 6, "Ic_PermitirCompra")
            .Parameters.Add("@Ic_PermitirDevolucoes", SqlDbType.Bit, 6, "Ic_PermitirDevolucoes")
            .Parameters.Add("@Ic_PermitirOutrasSaidas", SqlDbType.Bit, 6, "Ic_PermitirOutrasSaidas")
            .Parameters.Add("@Ic_PermitirVenda", SqlDbType.Bit, 6, "Ic_PermitirVenda")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Utilizado", SqlDbType.Bit, 6, "Ic_Utilizado")
            ' The series name is declared VarChar with size 2, so a longer string is cut to that
            ' length before it is sent.
            .Parameters.Add("@Nm_Serie", SqlDbType.VarChar, 2, "Nm_Serie")
            .Parameters.Add("@Tp_Emissao", SqlDbType.Int, 10, "Tp_Emissao")
            .Parameters.Add("@Tp_Numeracao", SqlDbType.Int, 10, "Tp_Numeracao")
        End With
        Return sqlComando
    End Function

    ''' <summary>
    ''' Retorna um comando de atualizacao cadastrando os valores default.
    ''' </summary>
    ''' <returns>Objeto SqlCommand</returns>
    ''' <remarks>Antes de executar, sera necessario popular os valores default no parameters.Item("@NmCampo").Value = 0</remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' Declares the same twelve parameters as the insert builder, which lets _alterar reuse the
        ' insert field mapping; the update text must use these same names.
        Dim sqlUpDate As String = SerieNFDALSQL._consultarSQLUpdate()
        Dim sqlComando As New SqlCommand(sqlUpDate, CType(conexao, SqlConnection))
        With sqlComando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Serie", SqlDbType.Int, 10, "Cd_Serie")
            .Parameters.Add("@Ic_ObrigatorioDigPessoa", SqlDbType.Bit, 6, "Ic_ObrigatorioDigPessoa")
            .Parameters.Add("@Ic_PermitirCompra", SqlDbType.Bit, 6, "Ic_PermitirCompra")
            .Parameters.Add("@Ic_PermitirDevolucoes", SqlDbType.Bit, 6, "Ic_PermitirDevolucoes")
            .Parameters.Add("@Ic_PermitirOutrasSaidas", SqlDbType.Bit, 6, "Ic_PermitirOutrasSaidas")
            .Parameters.Add("@Ic_PermitirVenda", SqlDbType.Bit, 6, "Ic_PermitirVenda")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Utilizado", SqlDbType.Bit, 6, "Ic_Utilizado")
            .Parameters.Add("@Nm_Serie", SqlDbType.VarChar, 2, "Nm_Serie")
            .Parameters.Add("@Tp_Emissao", SqlDbType.Int, 10, "Tp_Emissao")
            .Parameters.Add("@Tp_Numeracao", SqlDbType.Int, 10, "Tp_Numeracao")
        End With
        Return sqlComando
    End Function

    ''' <summary>
    ''' Retorna um comando de exclusao cadastrando os valores default.
    ''' </summary>
    ''' <returns>Objeto SqlCommand</returns>
    ''' <remarks>Antes de executar, sera necessario popular os valores default no parameters.Item("@NmCampo").Value = 0</remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdSerie As Byte) As DbCommand
        ' Declares only the two key parameters; the CdPessoaUsuaria and CdSerie arguments are not
        ' read here.
        Dim sqlDelete As String = SerieNFDALSQL._consultarSQLDelete()
        Dim sqlComando As New SqlCommand(sqlDelete, CType(conexao, SqlConnection))
        With sqlComando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Serie", SqlDbType.Int, 10, "Cd_Serie")
        End With
        Return sqlComando
    End Function

    ''' <summary>
    ''' Retorna um comando de consulta
    '''    CheckSumDoRegistroPAF
    ''' </summary>
    ''' <returns>Objeto SqlCommand</returns>
    ''' <remarks>Antes de executar, sera necessario popular os valores default no parameters.Item("@NmCampo").Value = 0</remarks>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        ' The record checksum command needs only the two key parameters, and
        ' _atualizarCheckSumDeRegistroPAF fills them in.
        Dim sqlSelect As String = SerieNFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim sqlComando As New SqlCommand(sqlSelect, CType(conexao, SqlConnection))
        With sqlComando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Serie", SqlDbType.Int, 10, "Cd_Serie")
        End With
        Return sqlComando
    End Function

    ''' <summary>
    ''' Retorna um comando de atualizacao cadastrando os valores default.
    ''' </summary>
    ''' <returns>Objeto SqlCommand</returns>
    ''' <remarks>Antes de executar, sera necessario popular os valores default no parameters.Item("@NmCampo").Value = 0</remarks>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        ' The table checksum command has no parameters, so it is returned ready to run.
        Dim sqlSelect As String = SerieNFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim sqlComando As New SqlCommand(sqlSelect, CType(conexao, SqlConnection))
        Return sqlComando
    End Function

End Class
