' Reads and writes receivable-per-revenue rows in SQL Server with ADO.NET SqlCommand objects,
' implementing IContaAReceberDeReceitaDAL over the connection held by BancoDeDados.Conexao. Each
' method takes its SQL text from ContaAReceberDeReceitaDALSQL and keys rows by three integers:
' CdContaAReceber, CdPessoaUsuaria and NoReceita. The query methods bind a key only when it is
' non-zero, using names without underscores such as @CdContaAReceber. The write and checksum
' methods use builders in the CommandDB region that declare underscored names such as
' @Cd_ContaAReceber, which the caller then fills. Each SqlException is rethrown as
' ExecuteSqlException carrying text merged from the failing command and the error.
Imports BriviLio.Valor.Comum

Public Class ContaAReceberDeReceitaDALSqlServer

    Implements IContaAReceberDeReceitaDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever keys are non-zero. The caller owns
    ''' the reader and must close it before running another command on the same connection. Closing
    ''' the connection stays with the caller.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
Optional ByVal CdContaAReceber As Int32 = 0,
Optional ByVal CdPessoaUsuaria As Int32 = 0,
Optional ByVal NoReceita As Int32 = 0) As Common.DbDataReader Implements IContaAReceberDeReceitaDAL._consultar

        ' The SQL builder gets the same three values that decide the bindings below. A zero key
        ' means "not given" to both, so the placeholders in the text and the bound parameters must
        ' stay in step.
        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._consultarSQLSelect(CdContaAReceber,
                                                                             CdPessoaUsuaria,
                                                                             NoReceita)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL,
                                                                       BDados.Conexao)
        ' A zero key binds no parameter. For example, CdContaAReceber=5, CdPessoaUsuaria=0,
        ' NoReceita=2 binds only @CdContaAReceber=5 and @NoReceita=2.
        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita <> 0 Then
            With comando
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        ' ExecuteReader runs inside the Try so that SQL errors raised while starting the query
        ' surface as ExecuteSqlException. Errors raised later, while the caller reads rows, are
        ' not wrapped here.
        Try
            Return comando.ExecuteReader
        Catch exec As SqlClient.SqlException
            ' The wrapper's message is built from the command and the SqlException, and the
            ' original exception is passed along as the second argument. Any other exception type
            ' is rethrown unchanged by the next Catch.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Follows the same path as _consultar but takes its SQL from _obterSQLSelect. The keys are
    ''' ByRef, yet this method never assigns them, so the caller's variables stay unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
ByRef CdContaAReceber As Int32,
ByRef CdPessoaUsuaria As Int32,
ByRef NoReceita As Int32) As Common.DbDataReader Implements IContaAReceberDeReceitaDAL._obter

        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._obterSQLSelect(CdContaAReceber,
                                                                             CdPessoaUsuaria,
                                                                             NoReceita)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL,
                                                                       BDados.Conexao)
        ' As in _consultar, a key equal to 0 is left unbound. A caller who passes all three keys
        ' gets all three parameters bound.
        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita <> 0 Then
            With comando
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Try
            Return comando.ExecuteReader
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object through the command prepared by
    ''' _consultarComandoIncluir. All four parameters are already declared there, so only their
    ''' values are set here.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) Implements IContaAReceberDeReceitaDAL._incluir

        ' This insert command uses underscored parameter names. The query methods above use
        ' different names, so the two sets of SQL text are not interchangeable.
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ContaAReceberDeReceitaBO
            ' CdContaAReceber is an Int32, and comparing it with Nothing compares it with 0. A key
            ' of 0 is therefore stored as NULL rather than 0, and the same holds for
            ' CdPessoaUsuaria and NoReceita.
            If .CdContaAReceber <> Nothing Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' IcSincronizado is tested with IsDBNull rather than against Nothing. An unset flag is
            ' sent as NULL only when the property actually holds DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoReceita <> Nothing Then
                comando.Parameters("@No_Receita").Value = .NoReceita
            Else
                comando.Parameters("@No_Receita").Value = Convert.DBNull
            End If

        End With

        ' ExecuteNonQuery's affected-row count is discarded. An insert that touches no row does
        ' not raise an error here.
        Try
            comando.ExecuteNonQuery()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates one row with the same value mapping as _incluir. The only difference is the command
    ''' text, which comes from _consultarSQLUpdate via _consultarComandoAtualizar.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) Implements IContaAReceberDeReceitaDAL._alterar

        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ContaAReceberDeReceitaBO
            ' A zero key is sent as NULL here too. Which row the update matches depends on the
            ' UPDATE text's WHERE clause, which this method does not inspect.
            If .CdContaAReceber <> Nothing Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoReceita <> Nothing Then
                comando.Parameters("@No_Receita").Value = .NoReceita
            Else
                comando.Parameters("@No_Receita").Value = Convert.DBNull
            End If

        End With

        Try
            ' As with the insert, an update that matches no row completes without an error or any
            ' signal to the caller.
            comando.ExecuteNonQuery()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the three keys through the command built by _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdContaAReceber As Int32,
                         ByRef CdPessoaUsuaria As Int32,
                         ByRef NoReceita As Int32) Implements IContaAReceberDeReceitaDAL._excluir

        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,
                                                                  CdContaAReceber,
                                                                  CdPessoaUsuaria,
                                                                  NoReceita)
        ' Unlike the insert and update paths, all three keys are bound as given, even when 0. A
        ' zero key is sent as the value 0, not NULL.
        With comando
            .Parameters("@Cd_ContaAReceber").Value = CdContaAReceber
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_Receita").Value = NoReceita
        End With

        Try
            comando.ExecuteNonQuery()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Esta função testa se já existe um objeto igual no BD a partir dos parametros informados.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
ByRef CdContaAReceber As Int32,
ByRef CdPessoaUsuaria As Int32,
ByRef NoReceita As Int32) As Boolean Implements IContaAReceberDeReceitaDAL._existe

        ' The SQL comes from _existeSQLSelect, and parameters are bound with the same
        ' zero-means-absent rule as _consultar.
        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._existeSQLSelect(CdContaAReceber,
                                                                             CdPessoaUsuaria,
                                                                             NoReceita)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL,
                                                                       BDados.Conexao)
        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita <> 0 Then
            With comando
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        ' The scalar is held as a String. When the query returns no row, ExecuteScalar gives
        ' Nothing, and VB compares Nothing as equal to String.Empty, so that case returns False.
        Dim count As String
        Try
            count = comando.ExecuteScalar
            ' Any non-empty first-column value from the first row counts as existing. For example,
            ' a returned 1 becomes "1" and the method returns True.
            If count <> String.Empty Then
                Return True
            End If
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

        ' Reached when the scalar was Nothing or an empty string.
        Return False

    End Function

    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador as an Int32. The value
    ''' is converted implicitly from the object that ExecuteScalar returns.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IContaAReceberDeReceitaDAL._consultarIdentificador

        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._consultarSQLSelectIdentificador()
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL, BDados.Conexao)

        Try
            ' The query has no parameters, so its result depends only on the current table
            ' contents read through this connection.
            Return comando.ExecuteScalar()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                          exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Métodos de acesso ao Banco com tratamento CheckSum, PAF-ECF"

    ''' <summary>
    ''' Este método retorna o checkSum de um registro, baseado na primary key passada via parametro. método: _obterNoCheckSum
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
ByRef CdContaAReceber As Int32,
ByRef CdPessoaUsuaria As Int32,
ByRef NoReceita As Int32) As Int32 Implements IContaAReceberDeReceitaDAL._obterNoCheckSum

        ' Binds keys with the same zero-means-absent rule as _consultar. A key of 0 therefore
        ' drops out of the parameter set.
        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._obterNoCheckSumSQLSelect(CdContaAReceber,
                                                                             CdPessoaUsuaria,
                                                                             NoReceita)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL,
                                                                       BDados.Conexao)
        If CdContaAReceber <> 0 Then
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoReceita <> 0 Then
            With comando
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Try
            ' The query runs once here to test for DBNull and a second time below to produce the
            ' value. A NULL checksum returns Nothing, which becomes 0 for the Int32 result, so 0
            ' also stands for "no checksum".
            If IsDBNull(comando.ExecuteScalar) Then
                Return Nothing
            End If
            Return comando.ExecuteScalar
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Este método Atualiza o registro de checksum de culsuca baseado numa PK. método: _atualizarCheckSumDeRegistroPAF
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) Implements IContaAReceberDeReceitaDAL._atualizarCheckSumDeRegistroPAF

        ' The command from _obterComandoCheckSumDeRegistroPAF declares only the three key
        ' parameters. IcSincronizado plays no part in this per-row checksum update.
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ContaAReceberDeReceitaBO
            ' As in _incluir, a key equal to 0 is sent as NULL.
            If .CdContaAReceber <> Nothing Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoReceita <> Nothing Then
                comando.Parameters("@No_Receita").Value = .NoReceita
            Else
                comando.Parameters("@No_Receita").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Este método Atualiza todos os registro de checksum de culsuca baseado em todos os registros da tabela. método: _atualizarCheckSumDeTabelaPAF
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaAReceberDeReceitaDAL._atualizarCheckSumDeTabelaPAF

        ' The table-wide checksum update takes no parameters. It is built fresh on each call and
        ' run once.
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' este método checa todos os registros, para verificar se está tudo ok. método: _validarCheckSumDeTabelaPAF
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaAReceberDeReceitaDAL._validarCheckSumDeTabelaPAF

        ' The validation query runs with no parameters over the whole table.
        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL, BDados.Conexao)

        Dim Res As Boolean = False

        Try
            ' Only a scalar equal to 0 yields True; any other number yields False. Because Res
            ' starts as False, a scalar that is not 0 still returns False.
            If comando.ExecuteScalar() = 0 Then
                Res = True
            End If
            Return Res
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Este método retorna verdadeiro/falso baseado no checksum encontrado no registro. método: _validarCheckSumDeRegistroPAF
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                   ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) As Boolean Implements IContaAReceberDeReceitaDAL._validarCheckSumDeRegistroPAF

        ' The per-row validation declares its own underscored key parameters here instead of using
        ' a CommandDB builder.
        Dim textoSQL As String = ContaAReceberDeReceitaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSQL, BDados.Conexao)

        With comando
            ' The fourth argument of Parameters.Add sets SourceColumn, which maps the parameter to
            ' a column for DataAdapter use. The values are still assigned explicitly below.
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With

        With ContaAReceberDeReceitaBO
            ' A zero key is sent as NULL, matching the mapping used when the checksum was written
            ' by _atualizarCheckSumDeRegistroPAF.
            If .CdContaAReceber <> Nothing Then
                comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoReceita <> Nothing Then
                comando.Parameters("@No_Receita").Value = .NoReceita
            Else
                comando.Parameters("@No_Receita").Value = Convert.DBNull
            End If

        End With

        Dim Res As Boolean
        Try
            ' As in the table check, a scalar of 0 means valid. Res is left at its default of
            ' False for any other result.
            If comando.ExecuteScalar() = 0 Then
                Res = True
            End If
            Return Res
        Catch exec As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando,
                                                                                  exec),
                                                                                  exec)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region


#Region "CommandDB"
    ''' <summary>
    ''' Define o comando SQLInsert, sua conexao e seus parametros
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Builds a new insert command on every call, bound to the given connection. The parameters
        ' are declared without values so that _incluir can fill them.
        Dim textoSql As String = ContaAReceberDeReceitaDALSQL._consultarSQLInsert
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSql, conexao)

        With comando
            ' These names must match the placeholders in _consultarSQLInsert and the names
            ' _incluir writes to. A mismatch raises an error when the value is set or when the
            ' command runs.
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Define o comando SQLUpdate, sua conexao e seus parametros
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' Same parameter set as the insert builder, paired with the text from _consultarSQLUpdate
        ' for _alterar.
        Dim textoSql As String = ContaAReceberDeReceitaDALSQL._consultarSQLUpdate
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSql, conexao)

        With comando
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared and no values set. Its key
    ''' arguments are not read, because _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdContaAReceber As Int32,
                                              ByRef CdPessoaUsuaria As Int32,
                                              ByRef NoReceita As Int32) As Common.DbCommand

        Dim textoSql As String = ContaAReceberDeReceitaDALSQL._consultarSQLDelete
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSql, conexao)

        With comando
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Prepares the per-row checksum update used by _atualizarCheckSumDeRegistroPAF. The three key
    ''' parameters are declared here and filled by the caller.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim textoSql As String = ContaAReceberDeReceitaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(textoSql, conexao)

        With comando
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
        End With

        Return comando

    End Function

    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim textoSql As String = ContaAReceberDeReceitaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        ' No parameters are declared, since the table-wide checksum update acts on all rows.
        Return New SqlClient.SqlCommand(textoSql, conexao)

    End Function
#End Region

End Class
