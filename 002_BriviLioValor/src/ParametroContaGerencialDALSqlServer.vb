' Maps one account-parameter record to SQL Server, one record per user code, covering queries,
' insert, update, delete, existence tests and checksum upkeep. Every SQL text comes from
' ParametroContaGerencialDALSQL; this class only builds SqlCommand objects on the shared
' BancoDeDados.Conexao, binds values and runs them. Insert, update, delete and checksum updates
' get prebuilt commands from the private builders under "Comandos", which declare every parameter
' with no value, and the public operation then fills in each value. Any SqlException is rethrown
' as ExecuteSqlException, whose message is built from the failing command and the error.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' All members are private and marked Implements, so callers can reach them only through an
''' IParametroContaGerencialDAL reference, never through this class type.
''' </summary>
Public Class ParametroContaGerencialDALSqlServer
    Implements IParametroContaGerencialDAL

#Region "Consultar"
    ''' <summary>
    ''' Returns an open reader over the rows selected by the builder's SELECT; the caller owns the
    ''' reader and must close it. The optional code defaults to 0.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0) As Common.DbDataReader Implements IParametroContaGerencialDAL._consultar
        Dim strSQL As String = ParametroContaGerencialDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        ' An Integer compared with Nothing is compared with 0, so the parameter is bound only for
        ' a nonzero code. For 0 nothing is bound, and the text from _consultarSQLSelect must then
        ' not use @CdPessoaUsuaria, or execution raises a SqlException.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Dim reader As SqlDataReader
            ' The reader keeps the connection busy until it is closed. On a SqlConnection without
            ' multiple active result sets, no other command here can run on BDados.Conexao
            ' meanwhile.
            reader = comando.ExecuteReader()
            Return reader
        Catch exSql As SqlException
            ' Wrapping keeps the original SqlException as the inner exception, and the message is
            ' built from this command, including its parameters.
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Same pattern as _consultar, but with the SELECT from _obterSQLSelect. The code is taken
    ''' ByRef only to be read, and it returns an open reader that the caller must close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IParametroContaGerencialDAL._obter
        Dim strSQL As String = ParametroContaGerencialDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        ' A code of 0 binds no parameter, as in _consultar.
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Dim reader As SqlDataReader
            reader = comando.ExecuteReader()
            Return reader
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one record from the BO using a new command from _consultarComandoIncluir. Every
    ''' declared parameter is given a value here before execution, so the names must stay in step
    ''' with that builder and with the insert text.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO) Implements IParametroContaGerencialDAL._incluir
        ' A new command is built per call, so values from a previous insert never leak into this
        ' one.
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroContaGerencialBO
            ' Each code equal to Nothing, which is 0 for a numeric property, is stored as NULL.
            ' For example, CdContaAPagar = 0 writes NULL, while 42 writes 42, so a real code of 0
            ' cannot be saved.
            If .CdContaAPagar <> Nothing Then
                cmd.Parameters("@Cd_ContaAPagar").Value = .CdContaAPagar
            Else
                ' Convert.DBNull is needed because a parameter whose Value is left as Nothing
                ' counts as not supplied and makes SQL Server reject the statement.
                cmd.Parameters("@Cd_ContaAPagar").Value = Convert.DBNull
            End If
            If .CdContaAReceber <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If
            If .CdContaAReceberAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceberAFaturar").Value = .CdContaAReceberAFaturar
            Else
                cmd.Parameters("@Cd_ContaAReceberAFaturar").Value = Convert.DBNull
            End If
            If .CdContaAtivoImobilizado <> Nothing Then
                cmd.Parameters("@Cd_ContaAtivoImobilizado").Value = .CdContaAtivoImobilizado
            Else
                cmd.Parameters("@Cd_ContaAtivoImobilizado").Value = Convert.DBNull
            End If
            If .CdContaCaixa <> Nothing Then
                cmd.Parameters("@Cd_ContaCaixa").Value = .CdContaCaixa
            Else
                cmd.Parameters("@Cd_ContaCaixa").Value = Convert.DBNull
            End If
            If .CdContaCartaFreteAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaCartaFreteAFaturar").Value = .CdContaCartaFreteAFaturar
            Else
                cmd.Parameters("@Cd_ContaCartaFreteAFaturar").Value = Convert.DBNull
            End If
            If .CdContaChequeEmCarteira <> Nothing Then
                cmd.Parameters("@Cd_ContaChequeEmCarteira").Value = .CdContaChequeEmCarteira
            Else
                cmd.Parameters("@Cd_ContaChequeEmCarteira").Value = Convert.DBNull
            End If
            If .CdContaChequeTrocoEmitido <> Nothing Then
                cmd.Parameters("@Cd_ContaChequeTrocoEmitido").Value = .CdContaChequeTrocoEmitido
            Else
                cmd.Parameters("@Cd_ContaChequeTrocoEmitido").Value = Convert.DBNull
            End If
            If .CdContaDespesaPerdaEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaDespesaPerdaEstoque").Value = .CdContaDespesaPerdaEstoque
            Else
                cmd.Parameters("@Cd_ContaDespesaPerdaEstoque").Value = Convert.DBNull
            End If
            If .CdContaDiferencaCaixa <> Nothing Then
                cmd.Parameters("@Cd_ContaDiferencaCaixa").Value = .CdContaDiferencaCaixa
            Else
                cmd.Parameters("@Cd_ContaDiferencaCaixa").Value = Convert.DBNull
            End If
            If .CdContaEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaEstoque").Value = .CdContaEstoque
            Else
                cmd.Parameters("@Cd_ContaEstoque").Value = Convert.DBNull
            End If
            If .CdContaHaverCliente <> Nothing Then
                cmd.Parameters("@Cd_ContaHaverCliente").Value = .CdContaHaverCliente
            Else
                cmd.Parameters("@Cd_ContaHaverCliente").Value = Convert.DBNull
            End If
            If .CdContaLucroAcumulado <> Nothing Then
                cmd.Parameters("@Cd_ContaLucroAcumulado").Value = .CdContaLucroAcumulado
            Else
                cmd.Parameters("@Cd_ContaLucroAcumulado").Value = Convert.DBNull
            End If
            If .CdContaPrejuizoAcumulado <> Nothing Then
                cmd.Parameters("@Cd_ContaPrejuizoAcumulado").Value = .CdContaPrejuizoAcumulado
            Else
                cmd.Parameters("@Cd_ContaPrejuizoAcumulado").Value = Convert.DBNull
            End If
            If .CdContaReceitaSobraEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaReceitaSobraEstoque").Value = .CdContaReceitaSobraEstoque
            Else
                cmd.Parameters("@Cd_ContaReceitaSobraEstoque").Value = Convert.DBNull
            End If
            If .CdContaValeAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaValeAFaturar").Value = .CdContaValeAFaturar
            Else
                cmd.Parameters("@Cd_ContaValeAFaturar").Value = Convert.DBNull
            End If
            ' The user code follows the same rule, so a BO with CdPessoaUsuaria = 0 is inserted
            ' with NULL in that column.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Unlike the codes, the flag is tested only for DBNull, so a False value is still sent
            ' as 0 and not turned into NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' Nothing is returned and the affected row count is discarded; only a SqlException
            ' signals failure.
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates from the BO using the command from _consultarComandoAtualizar. The null-mapping
    ''' rules are the same as in _incluir, so a field added to one method must be added to the other
    ''' and to both builders.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO) Implements IParametroContaGerencialDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroContaGerencialBO
            If .CdContaAPagar <> Nothing Then
                cmd.Parameters("@Cd_ContaAPagar").Value = .CdContaAPagar
            Else
                cmd.Parameters("@Cd_ContaAPagar").Value = Convert.DBNull
            End If
            If .CdContaAReceber <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If
            If .CdContaAReceberAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceberAFaturar").Value = .CdContaAReceberAFaturar
            Else
                cmd.Parameters("@Cd_ContaAReceberAFaturar").Value = Convert.DBNull
            End If
            If .CdContaAtivoImobilizado <> Nothing Then
                cmd.Parameters("@Cd_ContaAtivoImobilizado").Value = .CdContaAtivoImobilizado
            Else
                cmd.Parameters("@Cd_ContaAtivoImobilizado").Value = Convert.DBNull
            End If
            If .CdContaCaixa <> Nothing Then
                cmd.Parameters("@Cd_ContaCaixa").Value = .CdContaCaixa
            Else
                cmd.Parameters("@Cd_ContaCaixa").Value = Convert.DBNull
            End If
            If .CdContaCartaFreteAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaCartaFreteAFaturar").Value = .CdContaCartaFreteAFaturar
            Else
                cmd.Parameters("@Cd_ContaCartaFreteAFaturar").Value = Convert.DBNull
            End If
            If .CdContaChequeEmCarteira <> Nothing Then
                cmd.Parameters("@Cd_ContaChequeEmCarteira").Value = .CdContaChequeEmCarteira
            Else
                cmd.Parameters("@Cd_ContaChequeEmCarteira").Value = Convert.DBNull
            End If
            If .CdContaChequeTrocoEmitido <> Nothing Then
                cmd.Parameters("@Cd_ContaChequeTrocoEmitido").Value = .CdContaChequeTrocoEmitido
            Else
                cmd.Parameters("@Cd_ContaChequeTrocoEmitido").Value = Convert.DBNull
            End If
            If .CdContaDespesaPerdaEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaDespesaPerdaEstoque").Value = .CdContaDespesaPerdaEstoque
            Else
                cmd.Parameters("@Cd_ContaDespesaPerdaEstoque").Value = Convert.DBNull
            End If
            If .CdContaDiferencaCaixa <> Nothing Then
                cmd.Parameters("@Cd_ContaDiferencaCaixa").Value = .CdContaDiferencaCaixa
            Else
                cmd.Parameters("@Cd_ContaDiferencaCaixa").Value = Convert.DBNull
            End If
            If .CdContaEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaEstoque").Value = .CdContaEstoque
            Else
                cmd.Parameters("@Cd_ContaEstoque").Value = Convert.DBNull
            End If
            If .CdContaHaverCliente <> Nothing Then
                cmd.Parameters("@Cd_ContaHaverCliente").Value = .CdContaHaverCliente
            Else
                cmd.Parameters("@Cd_ContaHaverCliente").Value = Convert.DBNull
            End If
            If .CdContaLucroAcumulado <> Nothing Then
                cmd.Parameters("@Cd_ContaLucroAcumulado").Value = .CdContaLucroAcumulado
            Else
                cmd.Parameters("@Cd_ContaLucroAcumulado").Value = Convert.DBNull
            End If
            If .CdContaPrejuizoAcumulado <> Nothing Then
                cmd.Parameters("@Cd_ContaPrejuizoAcumulado").Value = .CdContaPrejuizoAcumulado
            Else
                cmd.Parameters("@Cd_ContaPrejuizoAcumulado").Value = Convert.DBNull
            End If
            If .CdContaReceitaSobraEstoque <> Nothing Then
                cmd.Parameters("@Cd_ContaReceitaSobraEstoque").Value = .CdContaReceitaSobraEstoque
            Else
                cmd.Parameters("@Cd_ContaReceitaSobraEstoque").Value = Convert.DBNull
            End If
            If .CdContaValeAFaturar <> Nothing Then
                cmd.Parameters("@Cd_ContaValeAFaturar").Value = .CdContaValeAFaturar
            Else
                cmd.Parameters("@Cd_ContaValeAFaturar").Value = Convert.DBNull
            End If
            ' When the user code is 0 it is bound as NULL, which the update text then receives as
            ' its value.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' A statement that matches no row raises no error here, because the row count returned
            ' by ExecuteNonQuery is ignored.
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by user code through the command from _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroContaGerencialDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)
        ' Bound unconditionally, so a code of 0 is sent as 0. This differs from insert and update,
        ' which would turn 0 into NULL.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Tells whether the existence SELECT returns a value for the code. The code parameter is bound
    ''' only when it is nonzero, as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroContaGerencialDAL._existe
        Dim strSQL As String = ParametroContaGerencialDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Dim result As String
            ' ExecuteScalar gives the first column of the first row, or Nothing when no row is
            ' returned. It is implicitly converted to String here.
            result = comando.ExecuteScalar()
            ' No row gives False, and a returned value gives True. What the column holds does not
            ' matter beyond that conversion.
            If result <> Nothing Then
                Return True
            Else
                Return False
            End If
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Runs the identifier SELECT, which takes no parameters, and returns its scalar as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroContaGerencialDAL._consultarIdentificador
        Dim strSQL As String = ParametroContaGerencialDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Try
            ' The Object result is implicitly converted to Integer, so a query that returns no row
            ' yields 0.
            Return comando.ExecuteScalar()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns the stored checksum number for a user code, or 0 when the column is NULL, because
    ''' Nothing returned as Integer is 0. A real 0 and NULL therefore look the same to callers.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroContaGerencialDAL._obterNoCheckSum
        Dim strSQL As String = ParametroContaGerencialDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The scalar query is executed twice. The first result is only tested for DBNull, and
            ' the second is converted and returned, so each call costs two round trips.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return Nothing
            Else
                Return comando.ExecuteScalar()
            End If
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "CheckSum"
    ''' <summary>
    ''' Runs the per-record checksum update for the BO's user code, using the command from
    ''' _obterComandoCheckSumDeRegistroPAF. Only the user code is read from the BO.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO) Implements IParametroContaGerencialDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ParametroContaGerencialBO
            ' A code of 0 is sent as NULL, following the same rule as _incluir.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update. The command has no parameters, so nothing from the
    ''' caller reaches the SQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IParametroContaGerencialDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validates the table checksum from the scalar of _selectValidarCheckSumDeTabelaPAFSQL,
    ''' returning False unless that scalar compares equal to 0.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IParametroContaGerencialDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = ParametroContaGerencialDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim Retorno As Boolean = False
        Try
            ' The Object result is compared late-bound with 0. A result of 0 gives True, 3 gives
            ' False, and no row (Nothing) also compares equal to 0 and gives True.
            If comando.ExecuteScalar() = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ParametroContaGerencialBO As ParametroContaGerencialBO) As Boolean Implements IParametroContaGerencialDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = ParametroContaGerencialDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim Retorno As Boolean
        With ParametroContaGerencialBO
            ' The parameter is added only for a nonzero code. For 0 the statement runs without it,
            ' so the SQL text must then not use @Cd_PessoaUsuaria.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
        End With
        Try
            ' Retorno starts as the Boolean default False, and only a scalar equal to 0 turns it
            ' True.
            If comando.ExecuteScalar() = 0 Then
                Retorno = True
            End If
            Return Retorno
        Catch exSql As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with all eighteen parameters declared but no values. _incluir must
    ''' assign every one, or execution fails with a missing parameter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = ParametroContaGerencialDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(strSQL, conexao)

        With cmd
            ' The size argument has no effect for fixed-length types such as Int and Bit. The last
            ' argument only sets SourceColumn, used when a data adapter maps row columns.
            .Parameters.Add("@Cd_ContaAPagar", SqlDbType.Int, 10, "Cd_ContaAPagar")
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_ContaAReceberAFaturar", SqlDbType.Int, 10, "Cd_ContaAReceberAFaturar")
            .Parameters.Add("@Cd_ContaAtivoImobilizado", SqlDbType.Int, 10, "Cd_ContaAtivoImobilizado")
            .Parameters.Add("@Cd_ContaCaixa", SqlDbType.Int, 10, "Cd_ContaCaixa")
            .Parameters.Add("@Cd_ContaCartaFreteAFaturar", SqlDbType.Int, 10, "Cd_ContaCartaFreteAFaturar")
            .Parameters.Add("@Cd_ContaChequeEmCarteira", SqlDbType.Int, 10, "Cd_ContaChequeEmCarteira")
            .Parameters.Add("@Cd_ContaChequeTrocoEmitido", SqlDbType.Int, 10, "Cd_ContaChequeTrocoEmitido")
            .Parameters.Add("@Cd_ContaDespesaPerdaEstoque", SqlDbType.Int, 10, "Cd_ContaDespesaPerdaEstoque")
            .Parameters.Add("@Cd_ContaDiferencaCaixa", SqlDbType.Int, 10, "Cd_ContaDiferencaCaixa")
            .Parameters.Add("@Cd_ContaEstoque", SqlDbType.Int, 10, "Cd_ContaEstoque")
            .Parameters.Add("@Cd_ContaHaverCliente", SqlDbType.Int, 10, "Cd_ContaHaverCliente")
            .Parameters.Add("@Cd_ContaLucroAcumulado", SqlDbType.Int, 10, "Cd_ContaLucroAcumulado")
            .Parameters.Add("@Cd_ContaPrejuizoAcumulado", SqlDbType.Int, 10, "Cd_ContaPrejuizoAcumulado")
            .Parameters.Add("@Cd_ContaReceitaSobraEstoque", SqlDbType.Int, 10, "Cd_ContaReceitaSobraEstoque")
            .Parameters.Add("@Cd_ContaValeAFaturar", SqlDbType.Int, 10, "Cd_ContaValeAFaturar")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' The flag is declared as Bit, so the value bound in _incluir is sent as 0 or 1.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same eighteen parameters as the insert builder. The two
    ''' lists must stay identical because _alterar fills them with the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL As String = ParametroContaGerencialDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(strSQL, conexao)

        With cmd
            .Parameters.Add("@Cd_ContaAPagar", SqlDbType.Int, 10, "Cd_ContaAPagar")
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_ContaAReceberAFaturar", SqlDbType.Int, 10, "Cd_ContaAReceberAFaturar")
            .Parameters.Add("@Cd_ContaAtivoImobilizado", SqlDbType.Int, 10, "Cd_ContaAtivoImobilizado")
            .Parameters.Add("@Cd_ContaCaixa", SqlDbType.Int, 10, "Cd_ContaCaixa")
            .Parameters.Add("@Cd_ContaCartaFreteAFaturar", SqlDbType.Int, 10, "Cd_ContaCartaFreteAFaturar")
            .Parameters.Add("@Cd_ContaChequeEmCarteira", SqlDbType.Int, 10, "Cd_ContaChequeEmCarteira")
            .Parameters.Add("@Cd_ContaChequeTrocoEmitido", SqlDbType.Int, 10, "Cd_ContaChequeTrocoEmitido")
            .Parameters.Add("@Cd_ContaDespesaPerdaEstoque", SqlDbType.Int, 10, "Cd_ContaDespesaPerdaEstoque")
            .Parameters.Add("@Cd_ContaDiferencaCaixa", SqlDbType.Int, 10, "Cd_ContaDiferencaCaixa")
            .Parameters.Add("@Cd_ContaEstoque", SqlDbType.Int, 10, "Cd_ContaEstoque")
            .Parameters.Add("@Cd_ContaHaverCliente", SqlDbType.Int, 10, "Cd_ContaHaverCliente")
            .Parameters.Add("@Cd_ContaLucroAcumulado", SqlDbType.Int, 10, "Cd_ContaLucroAcumulado")
            .Parameters.Add("@Cd_ContaPrejuizoAcumulado", SqlDbType.Int, 10, "Cd_ContaPrejuizoAcumulado")
            .Parameters.Add("@Cd_ContaReceitaSobraEstoque", SqlDbType.Int, 10, "Cd_ContaReceitaSobraEstoque")
            .Parameters.Add("@Cd_ContaValeAFaturar", SqlDbType.Int, 10, "Cd_ContaValeAFaturar")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        Dim strSQL As String = ParametroContaGerencialDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(strSQL, conexao)

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return cmd
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSql As String = ParametroContaGerencialDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(strSql, conexao)
        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update with no parameters, ready to execute as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSql As String = ParametroContaGerencialDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(strSql, conexao)
        Return cmd
    End Function

#End Region

End Class
