' Reads and writes stock-consolidation rows in SQL Server. Each method takes its statement text
' from EstoqueConsolidadoDALSQL, binds it to the SqlConnection held by BancoDeDados, adds
' parameters and runs it. Reads return an open data reader or a scalar. Writes copy the key and
' value properties of an EstoqueConsolidadoBO into a command prepared by one of the private
' builder methods at the end of the class. Rows are keyed by person, product and reference date,
' and a separate group of methods recomputes and checks a PAF checksum per row or for the whole
' table. Every SqlException is rethrown as ExecuteSqlException, with a message built by
' ParaString.MergeSqlEParametro from the command and the error.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Each interface member is implemented by a Private method, so code outside the class can reach it
''' only through an IEstoqueConsolidadoDAL reference. No fields are kept between calls, and each
''' call builds a fresh command on the connection it is given.
''' </summary>
Public Class EstoqueConsolidadoDALSqlServer
    Implements IEstoqueConsolidadoDAL

#Region " Consultar "

    ''' <summary>
    ''' Returns an open reader over the rows the generated text selects. A zero code or a default
    ''' date means no parameter is added for that key. The caller owns the reader and must close it.
    ''' While it is open, the same SqlConnection cannot run another command unless MARS is enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0, Optional DtReferencia As DateTime = Nothing) As Data.Common.DbDataReader Implements IEstoqueConsolidadoDAL._consultar

        'Foi necessário o casting para o SqlConnection para poder executar o 
        'SQL Consultar bem como seus parâmetros
        Dim comando As SqlCommand = Nothing

        ' The builder receives the same three values that decide below which parameters are added.
        ' The text it returns and this parameter list must therefore name the same placeholders. A
        ' placeholder without a matching parameter makes SQL Server raise an error when the
        ' command runs.
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)

        ' The connection is cast to SqlConnection because the SqlDbType-typed parameters below
        ' belong to the SqlClient provider; any other connection type fails the cast.
        comando = New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        'Adiciona os parâmetros do MsSqlServer para o SQL de SELECT

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' For a DateTime, Nothing means DateTime.MinValue (year 1), so a caller that leaves the
        ' date unset gets no date parameter. Year 1 also lies below the 1753 lower bound of
        ' SqlDbType.DateTime and could not be sent as a value.
        If DtReferencia <> Nothing Then
            With comando
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            Dim leitor As Data.SqlClient.SqlDataReader
            leitor = comando.ExecuteReader()
            Return leitor
        Catch ex As SqlException
            ' The original SqlException is passed as the second argument when wrapping. Exceptions
            ' of any other type propagate with their type unchanged.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Obter "

    ''' <summary>
    ''' Uses the same parameter scheme as _consultar, but takes its text from _obterSQLSelect and
    ''' has all three key values in the signature. A zero code or default date still drops its
    ''' parameter, so the builder has to leave that key out of the text too.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As DateTime) As Data.Common.DbDataReader Implements IEstoqueConsolidadoDAL._obter

        'Foi necessário o casting para o SqlConnection para poder executar o 
        'SQL Obter bem como seus parâmetros
        Dim comando As SqlCommand = Nothing

        ' The key values are passed by reference only to the builder and the parameter checks;
        ' nothing in this method assigns them.
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)

        comando = New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        'Adiciona os parâmetros do MsSqlServer para o SQL de SELECT

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With comando
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            Dim leitor As Data.SqlClient.SqlDataReader
            leitor = comando.ExecuteReader()
            Return leitor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Salvar "

    ''' <summary>
    ''' Inserts one row from the BO. It uses the command prepared by _consultarComandoIncluir, whose
    ''' seven parameters exist without values until this method fills each one by name.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO) Implements IEstoqueConsolidadoDAL._incluir
        Dim COM As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With EstoqueConsolidadoBO

            ' Zero codes and the default date are stored as SQL NULL rather than sent as 0 or year
            ' 1. For example, CdProduto = 0 writes NULL into Cd_Produto.
            If .CdPessoaUsuaria <> 0 Then
                COM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                COM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                COM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                COM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                COM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                COM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If

            ' The remaining columns are tested with IsDBNull, which is true only when the property
            ' holds DBNull.Value. A zero quantity or amount is therefore sent as 0, not NULL,
            ' unlike the key columns above.
            If Not IsDBNull(.NoChecksumPAF) Then
                COM.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                COM.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                COM.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                COM.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCustoMedio) Then
                COM.Parameters("@Vl_CustoMedio").Value = .VlCustoMedio
            Else
                COM.Parameters("@Vl_CustoMedio").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsRecuperar) Then
                COM.Parameters("@Vl_IcmsRecuperar").Value = .VlIcmsRecuperar
            Else
                COM.Parameters("@Vl_IcmsRecuperar").Value = Convert.DBNull
            End If

        End With
        ' The affected-row count from ExecuteNonQuery is discarded, so a statement that changes no
        ' rows raises nothing here.
        Try
            COM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(COM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors _incluir field for field, using the UPDATE text from _consultarComandoAtualizar. All
    ''' seven parameters are filled, with keys set to NULL when zero or default, so the row matched
    ''' depends on how that text uses the three key parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO) Implements IEstoqueConsolidadoDAL._alterar
        Dim COM As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With EstoqueConsolidadoBO

            If .CdPessoaUsuaria <> 0 Then
                COM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                COM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                COM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                COM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                COM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                COM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoChecksumPAF) Then
                COM.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                COM.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                COM.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                COM.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCustoMedio) Then
                COM.Parameters("@Vl_CustoMedio").Value = .VlCustoMedio
            Else
                COM.Parameters("@Vl_CustoMedio").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsRecuperar) Then
                COM.Parameters("@Vl_IcmsRecuperar").Value = .VlIcmsRecuperar
            Else
                COM.Parameters("@Vl_IcmsRecuperar").Value = Convert.DBNull
            End If

        End With
        Try
            COM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(COM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three key values. Unlike the insert and update, the values are bound exactly
    ''' as given, with no mapping of zero or the default date to NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As DateTime) Implements IEstoqueConsolidadoDAL._excluir
        Dim COM As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, DtReferencia)
        COM.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        COM.Parameters("@Cd_Produto").Value = CdProduto
        COM.Parameters("@Dt_Referencia").Value = DtReferencia
        Try
            COM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(COM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Existe "

    ''' <summary>
    ''' Função que executa o SQL de verificar se existe um item de Chave Primária associada
    ''' </summary>
    ''' <param name="BDados">Objeto de Banco de Dados</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As DateTime) As Boolean Implements IEstoqueConsolidadoDAL._existe
        ' Follows the same optional-key scheme as _consultar. A zero code or default date adds no
        ' parameter, and the builder receives the same values so its text can match.
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)

        ' A new SqlCommand is created on each call, so no parameters carry over from earlier
        ' checks.
        Dim comando As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        'Adiciona os parâmetros do MsSqlServer para o SQL de SELECT

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With comando
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            Dim resultado As String = Nothing
            ' ExecuteScalar returns the first column of the first row as Object, and the
            ' assignment converts it to String implicitly. With no rows it returns Nothing.
            resultado = comando.ExecuteScalar()
            ' VB string comparison treats Nothing as equal to String.Empty, so a query with no
            ' rows gives False. Any row whose first column converts to a non-empty string gives
            ' True.
            If resultado <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Consultar Identificador "

    ''' <summary>
    ''' Função que executa o SQL de SELECT IDENTITY
    ''' </summary>
    ''' <param name="BDados">Objeto de Banco de Dados</param>
    ''' <returns>Integer</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstoqueConsolidadoDAL._consultarIdentificador
        ' Takes no key values and adds no parameters, so the result depends only on the text from
        ' _consultarSQLSelectIdentificador.
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._consultarSQLSelectIdentificador()
        Dim SC As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        Try
            ' The Object scalar is converted implicitly to the Integer return type.
            Return SC.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SC, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Controle do CheckSum"

    ''' <summary>
    ''' Reads the stored checksum for one key and adds parameters under the same zero-or-default
    ''' rule as _consultar. It returns 0 when the query yields NULL or no row.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As DateTime) As Integer Implements IEstoqueConsolidadoDAL._obterNoCheckSum

        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)

        Dim comando As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))

        'Adiciona os parâmetros do MsSqlServer para o SQL de SELECT

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With comando
                .Parameters.Add("@CdProduto", Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With comando
                .Parameters.Add("@DtReferencia", Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            Dim checkSum As Integer
            ' ExecuteScalar runs twice, once for the DBNull test and again to read the value, so
            ' the query executes as two round trips. A NULL column gives 0 directly. With no rows,
            ' the first call returns Nothing, which fails IsDBNull, and the second Nothing also
            ' converts to 0.
            If IsDBNull(comando.ExecuteScalar) Then
                checkSum = 0
            Else
                checkSum = comando.ExecuteScalar
            End If
            Return checkSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-row checksum update for the BO's key. Only the three key properties are read,
    ''' mapped to NULL when zero or default as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO) Implements IEstoqueConsolidadoDAL._atualizarCheckSumDeRegistroPAF

        Dim COM As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With EstoqueConsolidadoBO

            ' The parameter names here use the underscore form declared in
            ' _obterComandoCheckSumDeRegistroPAF, so assignment by name finds them.
            If .CdPessoaUsuaria <> 0 Then
                COM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                COM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                COM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                COM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                COM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                COM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If

        End With

        Try
            COM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(COM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement. It takes no parameters, so its scope is set by the
    ''' SQL text alone.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstoqueConsolidadoDAL._atualizarCheckSumDeTabelaPAF

        Dim COM As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            COM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(COM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar compares equal to 0. OK starts as False, so any other
    ''' number leaves it False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstoqueConsolidadoDAL._validarCheckSumDeTabelaPAF

        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))
        Dim OK As Boolean = False

        Try
            ' The Object result is compared with 0 through VB's late-bound conversion, not a typed
            ' read of a column.
            If comando.ExecuteScalar = 0 Then
                OK = True
            End If
            Return OK
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks one row's checksum by key, declaring the parameters here instead of in a builder
    ''' method. OK is an uninitialised Boolean and so starts False, which means the result is True
    ''' only for a scalar equal to 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO) As Boolean Implements IEstoqueConsolidadoDAL._validarCheckSumDeRegistroPAF

        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(cmdSQL, CType(BDados.Conexao, SqlConnection))
        Dim OK As Boolean

        ' These names use the underscore form of the write commands (@Cd_PessoaUsuaria), not the
        ' @CdPessoaUsuaria form of the read queries. The text from
        ' _selectValidarCheckSumDeRegistroPAFSQL must use the same spelling.
        comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int)
        comando.Parameters.Add("@Cd_Produto", Data.SqlDbType.Int)
        comando.Parameters.Add("@Dt_Referencia", Data.SqlDbType.DateTime)

        With EstoqueConsolidadoBO
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> 0 Then
                comando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                comando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                comando.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                comando.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If

        End With

        Try
            ' The same zero test as the table-level check, applied here to the single key just
            ' bound.
            If comando.ExecuteScalar = 0 Then
                OK = True
            End If
            Return OK
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Consultar Comando "

    ''' <summary>
    ''' Prepares the INSERT command with all seven parameters declared but given no values. _incluir
    ''' sets each one by name afterwards, so the names here, the names there and the SQL
    ''' placeholders must all agree exactly. The fourth argument names a source column, but the
    ''' values are assigned directly rather than copied from a DataRow.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand
        'Foi necessário o casting para o SqlConnection para poder executar o 
        'SQL Incluir bem como seus parâmetros
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._consultarSQLInsert()
        ' The DbConnection argument is narrowed to SqlConnection by implicit conversion. A
        ' connection from another provider would raise InvalidCastException here.
        Dim comando As New SqlCommand(cmdSQL, conexao)

        'Adiciona os parâmetros do MsSqlServer para o SQL de INSERT

        'Coluna Cd_PessoaUsuaria
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'Coluna Cd_Produto
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        'Coluna Dt_Referencia
        comando.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        'Coluna No_ChecksumPAF
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        'Coluna Qt_Estoque
        comando.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        'Coluna Vl_CustoMedio
        comando.Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
        'Coluna Vl_IcmsRecuperar
        comando.Parameters.Add("@Vl_IcmsRecuperar", SqlDbType.Decimal, 15, "Vl_IcmsRecuperar")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, this time for the UPDATE text.
    ''' _alterar fills every value before executing.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand
        'Foi necessário o casting para o SqlConnection para poder executar o 
        'SQL Atualizar bem como seus parâmetros
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(cmdSQL, conexao)

        'Adiciona os parâmetros do MsSqlServer para o SQL de UPDATE

        'Coluna Cd_PessoaUsuaria
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'Coluna Cd_Produto
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        'Coluna Dt_Referencia
        comando.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        'Coluna No_ChecksumPAF
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        'Coluna Qt_Estoque
        comando.Parameters.Add("@Qt_Estoque", SqlDbType.Decimal, 15, "Qt_Estoque")
        'Coluna Vl_CustoMedio
        comando.Parameters.Add("@Vl_CustoMedio", SqlDbType.Decimal, 15, "Vl_CustoMedio")
        'Coluna Vl_IcmsRecuperar
        comando.Parameters.Add("@Vl_IcmsRecuperar", SqlDbType.Decimal, 15, "Vl_IcmsRecuperar")
        Return comando
    End Function

    ''' <summary>
    ''' Declares only the three key parameters of the DELETE text. _excluir assigns their values by
    ''' name after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As DateTime) As Data.Common.DbCommand
        'Foi necessário o casting para o SqlConnection para poder executar o 
        'SQL Excluir bem como seus parâmetros
        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(cmdSQL, conexao)

        'Adiciona os parâmetros do MsSqlServer para o SQL de DELETE

        'Coluna Cd_PessoaUsuaria
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'Coluna Cd_Produto
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        'Coluna Dt_Referencia
        comando.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the per-row checksum update. Their values are assigned
    ''' by _atualizarCheckSumDeRegistroPAF, which maps zero or default keys to NULL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(cmdSQL, conexao)

        'Adiciona os parâmetros do MsSqlServer para o SQL de UPDATE

        'Coluna Cd_PessoaUsuaria
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'Coluna Cd_Produto
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        'Coluna Dt_Referencia
        comando.Parameters.Add("@Dt_Referencia", SqlDbType.DateTime, 10, "Dt_Referencia")

        Return comando

    End Function

    ''' <summary>
    ''' Builds the table-level checksum command with no parameters, so _atualizarCheckSumDeTabelaPAF
    ''' can execute it exactly as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim cmdSQL As String = EstoqueConsolidadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(cmdSQL, conexao)

        Return comando

    End Function

#End Region

End Class
