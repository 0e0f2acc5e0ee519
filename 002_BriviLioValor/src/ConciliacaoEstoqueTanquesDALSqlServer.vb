' Reads and writes tank-stock reconciliation records, keyed by user code, reconciliation date and
' tank number, on SQL Server. Each interface method takes its SQL text from
' ConciliacaoEstoqueTanquesDALSQL and binds values from its arguments or from a
' ConciliacaoEstoqueTanquesBO. It then runs the command on the SqlConnection held in
' BancoDeDados.Conexao. Read methods add a parameter only for a non-default key value, while the
' insert, update and checksum writes declare every parameter and send DBNull for default values.
' The private helpers at the end prebuild those write commands with fixed parameter lists that the
' write methods then fill by name. Each execution rethrows a SqlException as ExecuteSqlException,
' with the original as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All members are Private, so callers reach them only through IConciliacaoEstoqueTanquesDAL, whose
''' members they implement.
''' </summary>
Public Class ConciliacaoEstoqueTanquesDALSqlServer
    Implements IConciliacaoEstoqueTanquesDAL

#Region "Métodos"

#Region "CRUD"

    ''' <summary>
    ''' Filtered read in which optional keys narrow the query. The same three values go to
    ''' _consultarSQLSelect and to the parameter checks below, so the SQL text and the bound
    ''' parameters come from one set of inputs. The reader is returned open and the caller owns it;
    ''' it must be closed before another command runs on the same connection, unless the connection
    ''' allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                 Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                 Optional ByVal DtConciliacao As Date = Nothing,
                                 Optional ByVal NoTanque As Byte = 0) As Common.DbDataReader _
Implements IConciliacaoEstoqueTanquesDAL._consultar

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarSQLSelect(CdPessoaUsuaria _
                                                    , DtConciliacao _
                                                    , NoTanque)

        ' The cast requires BancoDeDados.Conexao to be a SqlConnection. The connection must
        ' already be open before the command executes.
        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Comparing with Nothing tests against the type's default: 0 for the Integer and Byte keys
        ' and 1/1/0001 for the date. For example, CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria
        ' parameter.
        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        ' NoTanque is a Byte, so tank numbers run from 0 to 255, and tank 0 is never bound here.
        ' The value is widened to an Int parameter.
        If (NoTanque <> Nothing) Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from the command and the SQL error, so the
            ' parameter values travel with the exception. The SqlException is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Read of one record by its full key, with the same binding rules as _consultar but SQL from
    ''' _obterSQLSelect. The ByRef key arguments are only read, never assigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                                        ByRef CdPessoaUsuaria As Integer _
        , ByRef DtConciliacao As Date _
        , ByRef NoTanque As Byte _
                                        ) As Common.DbDataReader _
Implements IConciliacaoEstoqueTanquesDAL._obter

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._obterSQLSelect(CdPessoaUsuaria _
                                                    , DtConciliacao _
                                                    , NoTanque _
                                                    )

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        If (NoTanque <> Nothing) Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Insert. The command from _consultarComandoIncluir already declares all five parameters, so
    ''' each branch only sets a value. A parameter name not declared there would throw on lookup.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                                       ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO) _
Implements IConciliacaoEstoqueTanquesDAL._incluir

        Dim cmd = _consultarComandoIncluir(BDados.Conexao)

        With ConciliacaoEstoqueTanquesBO

            ' Key fields equal to their default (0 or 1/1/0001) are written as SQL NULL instead of
            ' the default value.
            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.DtConciliacao <> Nothing) Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            ' IcSincronizado and QtEstoque are tested with IsDBNull rather than against Nothing. A
            ' value of False or 0.0 is therefore written as a real value, and only a DBNull
            ' becomes SQL NULL.
            If (Not IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoTanque <> Nothing) Then
                cmd.Parameters("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters("@No_Tanque").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.QtEstoque)) Then
                cmd.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                cmd.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

        End With


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Update, bound exactly as in _incluir. Only the command text differs, taken here from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                                       ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO) _
Implements IConciliacaoEstoqueTanquesDAL._alterar

        Dim cmd = _consultarComandoAtualizar(BDados.Conexao)

        With ConciliacaoEstoqueTanquesBO

            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.DtConciliacao <> Nothing) Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoTanque <> Nothing) Then
                cmd.Parameters("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters("@No_Tanque").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.QtEstoque)) Then
                cmd.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                cmd.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

        End With


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delete by key. Unlike the other writes, the key values are bound as given with no
    ''' default-to-NULL mapping, so a zero code or tank number is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                                        ByRef CdPessoaUsuaria As Integer _
            , ByRef DtConciliacao As Date _
            , ByRef NoTanque As Byte _
                                        ) _
Implements IConciliacaoEstoqueTanquesDAL._excluir

        Dim cmd = _consultarComandoExcluir(BDados.Conexao _
                                  , CdPessoaUsuaria _
            , DtConciliacao _
            , NoTanque _
                                  )

        With cmd

            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters("@Dt_Conciliacao").Value = DtConciliacao

            .Parameters("@No_Tanque").Value = NoTanque

        End With


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Existence check with the same optional-parameter rules as _consultar. The date here is bound
    ''' as SqlDbType.Date, which drops the time part, whereas _consultar and _obter bind it as
    ''' DateTime.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
        , ByRef CdPessoaUsuaria As Integer _
        , ByRef DtConciliacao As Date _
        , ByRef NoTanque As Byte _
                                        ) As Boolean _
Implements IConciliacaoEstoqueTanquesDAL._existe

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._existeSQLSelect(CdPessoaUsuaria _
                                                    , DtConciliacao _
                                                    , NoTanque _
                                                    )

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        If (NoTanque <> Nothing) Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Dim registros As String

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' matches. The result is converted to String.
            registros = cmd.ExecuteScalar()

            ' VB string comparison treats Nothing as equal to String.Empty, so both "no matching
            ' row" and an empty value return False. Any non-empty value returns True.
            If registros <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless _consultarSQLSelectIdentificador query and converts its scalar result
    ''' with CInt.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
Implements IConciliacaoEstoqueTanquesDAL._consultarIdentificador

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum of one record by key, with the same optional-parameter rules as
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
        ByRef CdPessoaUsuaria As Integer _
        , ByRef DtConciliacao As Date _
        , ByRef NoTanque As Byte _
                                        ) As Integer _
Implements IConciliacaoEstoqueTanquesDAL._obterNoCheckSum
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria _
                                                    , DtConciliacao _
                                                    , NoTanque _
                                                    )

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.DateTime)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        If (NoTanque <> Nothing) Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            ' A DBNull result returns Nothing, which becomes 0 for this Integer return type.
            ' Otherwise the query is executed again and that result is converted with CInt.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CInt(cmd.ExecuteScalar())
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record. The command from _obterComandoCheckSumDeRegistroPAF
    ''' carries only the three key parameters, filled here with defaults mapped to SQL NULL as in
    ''' _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO) _
        Implements IConciliacaoEstoqueTanquesDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ConciliacaoEstoqueTanquesBO

            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.DtConciliacao <> Nothing) Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            If (.NoTanque <> Nothing) Then
                cmd.Parameters("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Table-wide checksum refresh. The command from _obterComandoAtualizarCheckSumDeTabelaPAF has
    ''' no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
        Implements IConciliacaoEstoqueTanquesDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL compares equal
    ''' to 0. The comparison of the Object result with 0 is late-bound.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
        Implements IConciliacaoEstoqueTanquesDAL._validarCheckSumDeTabelaPAF

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        Dim Ret As Boolean = False

        Try
            If cmd.ExecuteScalar = 0 Then
                Ret = True
            End If
            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Per-record checksum check. The three key parameters are declared inline here rather than in
    ''' a helper, then filled from the BO with defaults sent as SQL NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO) As Boolean _
        Implements IConciliacaoEstoqueTanquesDAL._validarCheckSumDeRegistroPAF

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' The size argument does not limit fixed-size types such as Int or DateTime. The
        ' source-column name matters only when a DataAdapter maps rows.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        cmd.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        With ConciliacaoEstoqueTanquesBO

            If (.CdPessoaUsuaria <> Nothing) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.DtConciliacao <> Nothing) Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            If (.NoTanque <> Nothing) Then
                cmd.Parameters("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
        End With

        ' Ret starts as False by default, so any scalar other than 0 returns False.
        Dim Ret As Boolean

        Try
            If cmd.ExecuteScalar = 0 Then
                Ret = True
            End If
            Return Ret
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Saves a reconciliation for a user, date and employee code; the date is bound as
    ''' SqlDbType.Date. An argument equal to its default (0 or 1/1/0001) adds no parameter at all,
    ''' leaving that name unbound in the SQL text.
    ''' </summary>
    Private Sub _salvarConciliacaoEstoqueTanques(ByRef BDados As BancoDeDados, _
        ByVal CdPessoaUsuaria As Integer _
        , ByVal DtConciliacao As Date _
        , ByVal CdFuncionarioFez As Integer _
                                        ) _
Implements IConciliacaoEstoqueTanquesDAL._salvarConciliacaoEstoqueTanques
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._salvarConciliacaoEstoqueTanquesSQL()

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        If (CdFuncionarioFez <> Nothing) Then
            With cmd
                .Parameters.Add("@CdFuncionarioFez", SqlDbType.Int)
                .Parameters("@CdFuncionarioFez").Value = CdFuncionarioFez
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the reconciliation result for a user, a reconciliation date and a stock date, with
    ''' both dates bound as SqlDbType.Date. As in _consultar, the open reader is handed to the
    ''' caller.
    ''' </summary>
    Private Function _consultarResultadoConciliacaoEstoqueTanques(ByRef BDados As BancoDeDados _
        , ByVal CdPessoaUsuaria As Integer _
        , ByVal DtConciliacao As Date _
        , ByVal DtEstoque As Date _
                                        ) As Common.DbDataReader _
Implements IConciliacaoEstoqueTanquesDAL._consultarResultadoConciliacaoEstoqueTanques
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarResultadoConciliacaoEstoqueTanquesSQL()

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (DtConciliacao <> Nothing) Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If

        If (DtEstoque <> Nothing) Then
            With cmd
                .Parameters.Add("@DtEstoque", SqlDbType.Date)
                .Parameters("@DtEstoque").Value = DtEstoque
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by user code only, with a code of 0 adding no parameter. The statement runs with
    ''' ExecuteNonQuery, so any affected-row count is discarded.
    ''' </summary>
    Private Sub _deletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacao(ByRef BDados As BancoDeDados _
        , ByVal CdPessoaUsuaria As Integer _
                                        ) _
    Implements IConciliacaoEstoqueTanquesDAL._deletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacao
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarDeletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacaoSQL()

        Dim cmd As New SqlCommand(strSQL, DirectCast(BDados.Conexao, SqlConnection))

        If (CdPessoaUsuaria <> Nothing) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#End Region

    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarSQLInsert

        Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")

        ' The sizes given for the Bit and Float parameters have no effect on these fixed-size
        ' types.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        cmd.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        cmd.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")


        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same parameter list as _consultarComandoIncluir. _alterar fills both commands
    ''' the same way, so the two lists must stay identical.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")

        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        cmd.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        cmd.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")


        Return cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared; _excluir sets their values
    ''' afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
        ByRef CdPessoaUsuaria As Integer _
        , ByRef DtConciliacao As Date _
        , ByRef NoTanque As Byte _
        ) As Common.DbCommand

        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._consultarSQLDelete

        Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")

        cmd.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")


        Return cmd
    End Function

    ''' <summary>
    ''' Key-only command for the per-record checksum update, which _atualizarCheckSumDeRegistroPAF
    ''' fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.DateTime, 10, "Dt_Conciliacao")
        cmd.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        Return cmd
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum SQL in a command with no parameters, for
    ''' _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQL = ConciliacaoEstoqueTanquesDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim cmd As New SqlCommand(strSQL, DirectCast(conexao, SqlConnection))
        Return cmd
    End Function


End Class
