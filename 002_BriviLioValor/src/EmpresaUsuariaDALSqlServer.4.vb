' Data-access routines on SQL Server for the company record keyed by CdPessoaUsuaria: deletion,
' existence and flag checks, checksum maintenance, ICMS ST kardex updates over a date range,
' report readers and last closing dates. Every method except _obterMonitoramento runs its command
' on the connection held in BDados. That command either comes ready-made from a factory
' (_consultarComandoExcluir and the checksum ones), which already declares the parameters, or is
' built from SQL text returned by EmpresaUsuariaDALSQL. Every method wraps a SqlException in
' ExecuteSqlException. Option Strict Off lets the late-bound comparisons of ExecuteScalar results
' with 0 compile.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class EmpresaUsuariaDALSqlServer : Implements IEmpresaUsuariaDAL

    ''' <summary>
    ''' Deletes the company row through the command built by _consultarComandoExcluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IEmpresaUsuariaDAL._excluir

        Dim Comm As Common.DbCommand
        Comm = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)
        ' The factory command must already declare "@Cd_PessoaUsuaria" (with the underscore),
        ' otherwise this indexer throws; only its value is set here.
        Comm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            ' The SQL error becomes an ExecuteSqlException whose message merges the command text
            ' and parameters with the error, keeping the original as inner exception; other
            ' exceptions are rethrown as they are.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a row exists for the key by testing whether the query returned any value at
    ''' all.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IEmpresaUsuariaDAL._existe
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' A key of 0 binds no parameter, so the statement produced by _existeSQLSelect for 0 must
        ' not reference @CdPessoaUsuaria, or SQL Server rejects it.
        If CdPessoaUsuaria <> 0 Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Dim varCd_PessoaUsuaria As String

        Try
            ' When no row matches, ExecuteScalar returns Nothing and CStr keeps it Nothing.
            varCd_PessoaUsuaria = CStr(Comm.ExecuteScalar())

            ' VB string equality treats Nothing as equal to String.Empty, so a missing row gives
            ' False; a returned 15 becomes "15" and gives True.
            If Not varCd_PessoaUsuaria = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single integer identifier from a parameterless query; a query returning no row
    ''' yields Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEmpresaUsuariaDAL._consultarIdentificador
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._consultarSQLSelectIdentificador()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return CInt(Comm.ExecuteScalar())
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one key, with the same rule as _existe of binding the
    ''' parameter only when the key is not 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IEmpresaUsuariaDAL._obterNoCheckSum
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for NULL and once more to read the value, so two
            ' round trips are made and both must see the same row.
            If IsDBNull(Comm.ExecuteScalar()) Then
                ' Nothing in an Integer function returns 0, so a NULL checksum, a missing row
                ' (CInt(Nothing)) and a real checksum of 0 all come back as 0.
                Return Nothing
            Else
                Return CInt(Comm.ExecuteScalar())
            End If
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer the PAF-ECF query yields for the key. The parameter is always bound
    ''' here, because this SQL text does not depend on the key.
    ''' </summary>
    Private Function _verificarSeExigidoPAFECF(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IEmpresaUsuariaDAL._verificarSeExigidoPAFECF
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL.SelectVerificarSeExigidoPAFECFSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            Return CInt(Comm.ExecuteScalar())
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the factory command that recalculates the stored checksum of one company row.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO) Implements IEmpresaUsuariaDAL._atualizarCheckSumDeRegistroPAF

        Dim Comm As Common.DbCommand
        Comm = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With EmpresaUsuariaBO
            ' A key equal to Nothing, the default of its type, is sent as SQL NULL instead of that
            ' default value.
            If .CdPessoaUsuaria <> Nothing Then
                Comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
        End With

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the factory command that refreshes the table-level checksum; it takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEmpresaUsuariaDAL._atualizarCheckSumDeTabelaPAF

        Dim Comm As Common.DbCommand
        Comm = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Checks the table-level checksum: the query's scalar must be exactly 0 for True.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEmpresaUsuariaDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim _return As Boolean = False
        Try
            ' Late-bound comparison under Option Strict Off; a scalar of 3, for example, leaves
            ' _return False.
            If Comm.ExecuteScalar() = 0 Then
                _return = True
            End If

            Return _return
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same check as the table variant but for one row; the result stays False unless the scalar
    ''' equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpresaUsuariaBO As EmpresaUsuariaBO) As Boolean Implements IEmpresaUsuariaDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim _return As Boolean

        With EmpresaUsuariaBO
            ' The key parameter is only added when it differs from its default, so the SQL text
            ' must cope with an undeclared @Cd_PessoaUsuaria in that case.
            If .CdPessoaUsuaria <> Nothing Then
                Comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                Comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
        End With

        Try
            If Comm.ExecuteScalar() = 0 Then
                _return = True
            End If

            Return _return
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reports whether responsibility control by shift change is enabled for the key: NULL or 0
    ''' gives False, and any other value such as 1 or 2 gives True.
    ''' </summary>
    Private Function _existeControleResponsabilidadePorTrocaTurno(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean Implements IEmpresaUsuariaDAL._existeControleResponsabilidadePorTrocaTurno
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._existeControleResponsabilidadePorTrocaTurnoSQL(CdPessoaUsuaria)
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' As in _obterNoCheckSum, the query is executed once for the NULL test and again for
            ' the comparison.
            If IsDBNull(Comm.ExecuteScalar()) Then
                Return False
            Else
                If Comm.ExecuteScalar() = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same three-way mapping as the shift-change check (NULL and 0 give False, anything else
    ''' True), using the nozzle-unlock query.
    ''' </summary>
    Private Function _existeControleResponsabilidadePorDesbloqueioDeBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean Implements IEmpresaUsuariaDAL._existeControleResponsabilidadePorDesbloqueioDeBico
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._existeControleResponsabilidadePorDesbloqueioDeBicoSQL(CdPessoaUsuaria)
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' Two executions again; the second result is compared late-bound with 0.
            If IsDBNull(Comm.ExecuteScalar()) Then
                Return False
            Else
                If Comm.ExecuteScalar() = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens a reader over the monitoring database for one client through the connection from
    ''' Comum.ConexaoMonitoramento, not through BDados.
    ''' </summary>
    Private Function _obterMonitoramento(ByRef BDados As BancoDeDados, ByVal IdCliente As Integer) As Common.DbDataReader Implements IEmpresaUsuariaDAL._obterMonitoramento
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._obterMonitoramentoSQL(IdCliente)
        Dim Conn As SqlConnection = Comum.ConexaoMonitoramento.ObterConexao()

        ' The monitoring connection is opened here only if it is Closed; it is left open
        ' afterwards because the returned reader depends on it.
        If Conn.State = ConnectionState.Closed Then
            Conn.Open()
        End If

        Dim Comm As SqlCommand = New SqlCommand(strSQL, Conn)

        ' Client id 0 binds no parameter, so the SQL built for 0 must not use @IdCliente.
        If IdCliente <> 0 Then
            With Comm
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        Dim DReader As SqlDataReader

        Try
            ' The reader is returned unread; the caller must consume and close it before the
            ' connection can run another command.
            DReader = Comm.ExecuteReader()

            Return DReader
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the ICMS ST kardex values from incoming-invoice items for the key between the two
    ''' dates, which are bound as SqlDbType.Date so any time part is dropped.
    ''' </summary>
    Private Sub _atualizarIcmsStDoKardexDeItemNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) Implements IEmpresaUsuariaDAL._atualizarIcmsStDoKardexDeItemNotaEntrada
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._atualizarIcmsStDoKardexDeItemNotaEntradaSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' @DtInicio depends on the key, not on the date. For key 0 only @CdPessoaUsuaria and
        ' @DtFinal are sent, so the statement must then run without @DtInicio.
        If CdPessoaUsuaria <> Nothing Then
            With Comm
                .Parameters.Add("@DtInicio", SqlDbType.Date)
                .Parameters("@DtInicio").Value = DtInicio
            End With
        End If

        ' @DtFinal is bound whatever the key.
        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the products' fiscal classification from the ICMS ST kardex over the range, with the
    ''' same binding as the incoming-invoice update.
    ''' </summary>
    Private Sub _atualizarClassificacaoFiscalProdutoDeIcmsStDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) Implements IEmpresaUsuariaDAL._atualizarClassificacaoFiscalProdutoDeIcmsStDoKardex
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._atualizarClassificacaoFiscalProdutoDeIcmsStDoKardexSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' As before, a key of 0 omits @DtInicio while the key and @DtFinal are still sent.
        If CdPessoaUsuaria <> Nothing Then
            With Comm
                .Parameters.Add("@DtInicio", SqlDbType.Date)
                .Parameters("@DtInicio").Value = DtInicio
            End With
        End If

        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates ICMS ST kardex values from fiscal-receipt items over the range, binding parameters
    ''' the same way.
    ''' </summary>
    Private Sub _atualizarIcmsStDoKardexDeItemCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) Implements IEmpresaUsuariaDAL._atualizarIcmsStDoKardexDeItemCupomFiscal
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._atualizarIcmsStDoKardexDeItemCupomFiscalSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' Key 0 again leaves @DtInicio unbound.
        If CdPessoaUsuaria <> Nothing Then
            With Comm
                .Parameters.Add("@DtInicio", SqlDbType.Date)
                .Parameters("@DtInicio").Value = DtInicio
            End With
        End If

        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates ICMS ST kardex values from outgoing-invoice items; unlike the three sibling updates,
    ''' it binds all three parameters unconditionally.
    ''' </summary>
    Private Sub _atualizarIcmsStDoKardexDeItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) Implements IEmpresaUsuariaDAL._atualizarIcmsStDoKardexDeItemNotaSaida
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._atualizarIcmsStDoKardexDeItemNotaSaidaSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With Comm
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Comm.ExecuteNonQuery()
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Opens a reader with stock by CST for the key and date range; all three parameters are always
    ''' bound, and the caller must close the reader.
    ''' </summary>
    Private Function _consultarEstoqueCST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements IEmpresaUsuariaDAL._consultarEstoqueCST
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._consultarEstoqueCSTSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With Comm
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Dim DReader As SqlDataReader

        Try
            ' The reader holds the BDados connection busy until it is closed.
            DReader = Comm.ExecuteReader()

            Return DReader
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens a reader for the integration report for the key and dates. Its SQL text comes from
    ''' _consultarIntegracaoFenlezoSQL, and the caller must close the reader.
    ''' </summary>
    Private Function _consultarIntegracaoAserco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, DtInicio As Date, DtFinal As Date) As Common.DbDataReader Implements IEmpresaUsuariaDAL._consultarIntegracaoAserco
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._consultarIntegracaoFenlezoSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With Comm
            .Parameters.Add("@DtInicio", SqlDbType.Date)
            .Parameters("@DtInicio").Value = DtInicio
        End With

        With Comm
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Dim DReader As SqlDataReader

        Try
            DReader = Comm.ExecuteReader()

            Return DReader
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the date of the last closing for the key. A query with no row gives Nothing, which
    ''' CDate turns into the default Date (Date.MinValue).
    ''' </summary>
    Private Function _obterDataDoUltimoFechamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date Implements IEmpresaUsuariaDAL._obterDataDoUltimoFechamento
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._obterDataDoUltimoFechamentoSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return CDate(Comm.ExecuteScalar())
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the date of the last fiscal closing, converted with CDate in the same way; callers
    ''' must treat Date.MinValue as "no closing found".
    ''' </summary>
    Private Function _obterDataDoUltimoFechamentoFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date Implements IEmpresaUsuariaDAL._obterDataDoUltimoFechamentoFiscal
        Dim strSQL As String
        strSQL = EmpresaUsuariaDALSQL._obterDataDoUltimoFechamentoFiscalSQL()
        Dim Comm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        With Comm
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return CDate(Comm.ExecuteScalar())
        Catch ew As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comm, ew), ew)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
