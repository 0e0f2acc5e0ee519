' Reads and writes bank-account entry rows in SQL Server, along with their checksum and
' reconciliation data. Each method gets its SQL text from LanCcBancariaDALSQL, creates a
' SqlCommand on the caller's open BDados.Conexao, binds parameters from its arguments or from a
' LanCcBancariaBO, and executes it. Depending on the method, the result comes back as an open
' DbDataReader, a scalar, a Boolean or nothing. Most lookups treat an argument of 0 or
' Date.MinValue as "no filter" and add its parameter only when it is set. The same arguments go to
' the SQL builder, so the builder's placeholders and the parameters added here must agree. Every
' SqlException is rethrown as ExecuteSqlException, with a message merged from the command and the
' error.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
Imports System.Transactions

''' <summary>
''' The members are Private but implement ILanCcBancariaDAL, so callers can reach them only through
''' a reference typed as that interface.
''' </summary>
Public Class LanCcBancariaDALSqlServer
    Implements ILanCcBancariaDAL

    ''' <summary>
    ''' Returns an open reader over the entries that match the filters that are set. The caller must
    ''' read and close it while BDados.Conexao stays open, because ExecuteReader ties the reader to
    ''' that connection.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional NoLanCcBancaria As Integer = 0, Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As DbDataReader Implements ILanCcBancariaDAL._consultar
        ' The builder receives the same filter values as the checks below, so a filter condition
        ' changed in one place must change in the other, or the text will reference an undeclared
        ' parameter or ignore a declared one.
        Dim strSQL As String = LanCcBancariaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, DtInicial, DtFinal)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' A zero code means "no filter", so this method cannot search for a row whose
        ' CdPessoaUsuaria really is 0.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        ' The date range is applied only when both ends are set; for example, DtInicial = 1 March
        ' with DtFinal left as Nothing (Date.MinValue) adds neither parameter.
        If DtInicial <> Date.MinValue AndAlso DtFinal <> Date.MinValue Then
            With comando
                ' Both ends are bound as SqlDbType.Date, so the range compares dates and not times
                ' of day.
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from both the command and the SQL error, and
            ' the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up entries by the key pair of user code and entry number and returns an open reader
    ''' that the caller must close. Each key is bound only when it is non-zero, following the same
    ''' rule as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As DbDataReader Implements ILanCcBancariaDAL._obter
        Dim strSQL As String = LanCcBancariaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one entry from the BO using the prepared command from _consultarComandoIncluir,
    ''' which already declares all seventeen parameters, so only their values are set here. Sentinel
    ''' "empty" values become SQL NULL: 0 for integer codes, Nothing for strings and Date.MinValue
    ''' for dates. For example, CdConciliacaoOFX = 0 stores NULL, not 0. The entry number is written
    ''' exactly as the BO holds it, and nothing here generates it.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LanCcBancariaBO As LanCcBancariaBO) Implements ILanCcBancariaDAL._incluir
        Dim comando As DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)

        With LanCcBancariaBO
            ' Each parameter name here must match one declared in _consultarComandoIncluir, or the
            ' indexer lookup fails before anything is sent.
            If .CdAgencia <> 0 Then comando.Parameters("@Cd_Agencia").Value = .CdAgencia Else comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdBanco <> 0 Then comando.Parameters("@Cd_Banco").Value = .CdBanco Else comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdConta <> 0 Then comando.Parameters("@Cd_Conta").Value = .CdConta Else comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoLanCCBancaria <> 0 Then comando.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria Else comando.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
            If .DsHistorico IsNot Nothing Then comando.Parameters("@Ds_Historico").Value = .DsHistorico Else comando.Parameters("@Ds_Historico").Value = Convert.DBNull
            If .DtLanPrevisto <> Date.MinValue Then comando.Parameters("@Dt_LanPrevisto").Value = .DtLanPrevisto Else comando.Parameters("@Dt_LanPrevisto").Value = Convert.DBNull
            If .DtLanRealizado <> Date.MinValue Then comando.Parameters("@Dt_LanRealizado").Value = .DtLanRealizado Else comando.Parameters("@Dt_LanRealizado").Value = Convert.DBNull
            ' The flag and amount fields go to NULL only when the property holds DBNull.Value;
            ' False or 0 is written as a value. For example, VlLancamento = 0 is stored as 0,
            ' while CdBanco = 0 above is stored as NULL.
            If Not IsDBNull(.IcConciliado) Then comando.Parameters("@Ic_Conciliado").Value = .IcConciliado Else comando.Parameters("@Ic_Conciliado").Value = Convert.DBNull
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then comando.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema Else comando.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If .IdLancamento IsNot Nothing Then comando.Parameters("@Id_Lancamento").Value = .IdLancamento Else comando.Parameters("@Id_Lancamento").Value = Convert.DBNull
            If .NmFavorecido IsNot Nothing Then comando.Parameters("@Nm_Favorecido").Value = .NmFavorecido Else comando.Parameters("@Nm_Favorecido").Value = Convert.DBNull
            If .NoLanCcBancaria <> 0 Then comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamento) Then comando.Parameters("@Vl_Lancamento").Value = .VlLancamento Else comando.Parameters("@Vl_Lancamento").Value = Convert.DBNull
            If Not IsDBNull(.VlSaldo) Then comando.Parameters("@Vl_Saldo").Value = .VlSaldo Else comando.Parameters("@Vl_Saldo").Value = Convert.DBNull
            If .CdConciliacaoOFX <> 0 Then comando.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX Else comando.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
        End With

        Try
            ' The affected-row count is discarded, so an insert that writes no row gives no sign
            ' of it here.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one entry with the same value-to-NULL mapping as _incluir, using the command from
    ''' _consultarComandoAtualizar. The key fields No_LanCcBancaria and Cd_PessoaUsuaria pass
    ''' through the same mapping, so a zero key is sent as NULL. Keep these assignments in step with
    ''' _incluir and with the parameter list of the update helper.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LanCcBancariaBO As LanCcBancariaBO) Implements ILanCcBancariaDAL._alterar
        Dim comando As DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)

        With LanCcBancariaBO
            If .CdAgencia <> 0 Then comando.Parameters("@Cd_Agencia").Value = .CdAgencia Else comando.Parameters("@Cd_Agencia").Value = Convert.DBNull
            If .CdBanco <> 0 Then comando.Parameters("@Cd_Banco").Value = .CdBanco Else comando.Parameters("@Cd_Banco").Value = Convert.DBNull
            If .CdConta <> 0 Then comando.Parameters("@Cd_Conta").Value = .CdConta Else comando.Parameters("@Cd_Conta").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoLanCCBancaria <> 0 Then comando.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria Else comando.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
            If .DsHistorico IsNot Nothing Then comando.Parameters("@Ds_Historico").Value = .DsHistorico Else comando.Parameters("@Ds_Historico").Value = Convert.DBNull
            If .DtLanPrevisto <> Date.MinValue Then comando.Parameters("@Dt_LanPrevisto").Value = .DtLanPrevisto Else comando.Parameters("@Dt_LanPrevisto").Value = Convert.DBNull
            If .DtLanRealizado <> Date.MinValue Then comando.Parameters("@Dt_LanRealizado").Value = .DtLanRealizado Else comando.Parameters("@Dt_LanRealizado").Value = Convert.DBNull
            If Not IsDBNull(.IcConciliado) Then comando.Parameters("@Ic_Conciliado").Value = .IcConciliado Else comando.Parameters("@Ic_Conciliado").Value = Convert.DBNull
            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then comando.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema Else comando.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If .IdLancamento IsNot Nothing Then comando.Parameters("@Id_Lancamento").Value = .IdLancamento Else comando.Parameters("@Id_Lancamento").Value = Convert.DBNull
            If .NmFavorecido IsNot Nothing Then comando.Parameters("@Nm_Favorecido").Value = .NmFavorecido Else comando.Parameters("@Nm_Favorecido").Value = Convert.DBNull
            If .NoLanCcBancaria <> 0 Then comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            If Not IsDBNull(.VlLancamento) Then comando.Parameters("@Vl_Lancamento").Value = .VlLancamento Else comando.Parameters("@Vl_Lancamento").Value = Convert.DBNull
            If Not IsDBNull(.VlSaldo) Then comando.Parameters("@Vl_Saldo").Value = .VlSaldo Else comando.Parameters("@Vl_Saldo").Value = Convert.DBNull
            If .CdConciliacaoOFX <> 0 Then comando.Parameters("@Cd_ConciliacaoOFX").Value = .CdConciliacaoOFX Else comando.Parameters("@Cd_ConciliacaoOFX").Value = Convert.DBNull
        End With

        Try
            ' As with the insert, the number of rows updated is not checked, so an update that
            ' matches no row completes without error.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one entry by its key pair. Unlike _incluir and _alterar, the key values are assigned
    ''' as given, so a zero is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) Implements ILanCcBancariaDAL._excluir
        Dim comando As DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLanCcBancaria)

        ' The parameter names use the underscore form declared in _consultarComandoExcluir, which
        ' differs from the @CdPessoaUsuaria form used by the lookup queries.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@No_LanCcBancaria").Value = NoLanCcBancaria

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Boolean Implements ILanCcBancariaDAL._existe
        Dim strSQL As String = LanCcBancariaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim resultado As String

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing, and VB string comparison
            ' treats Nothing as equal to String.Empty, so the method returns False. Any non-empty
            ' first value, such as "1", returns True.
            resultado = CStr(comando.ExecuteScalar())
            If resultado <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar of the identifier query. No parameters are bound, so the result
    ''' does not depend on any user or entry code.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILanCcBancariaDAL._consultarIdentificador
        Dim strSQL As String = LanCcBancariaDALSQL._consultarSQLSelectIdentificador()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return CInt(comando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one entry, or 0 when the query yields DBNull. Keys
    ''' are bound only when non-zero, as in _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As Integer Implements ILanCcBancariaDAL._obterNoCheckSum
        Dim strSQL As String = LanCcBancariaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        Try
            ' The DBNull test and the returned value come from two separate executions of the same
            ' command, so both run on BDados.Conexao one after the other.
            If IsDBNull(comando.ExecuteScalar()) Then Return 0
            Return CInt(comando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the stored checksum of one entry, identified by the BO's key pair. A zero key is
    ''' bound as NULL, not 0.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCcBancariaBO As LanCcBancariaBO) Implements ILanCcBancariaDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand
        ' The command arrives with both key parameters already declared, so only their values are
        ' set below.
        comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With LanCcBancariaBO
            If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .NoLanCcBancaria <> 0 Then comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the table-level checksum. The command has no parameters, so the statement is
    ''' the same on every call.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILanCcBancariaDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand
        comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the table-level validation query returns 0. Any other number, such as
    ''' 3, leaves valido False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILanCcBancariaDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = LanCcBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim valido As Boolean = False

        Try
            ' The scalar is an Object compared with the integer 0, which depends on VB's
            ' late-bound comparison converting the value returned from the database.
            If comando.ExecuteScalar() = 0 Then valido = True
            Return valido
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one entry. As with the table check, a scalar of 0 means valid and
    ''' any other value leaves valido at its default of False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCcBancariaBO As LanCcBancariaBO) As Boolean Implements ILanCcBancariaDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = LanCcBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim valido As Boolean

        ' The parameters are declared with their types before values are assigned, because the
        ' indexer lookups below need them to exist already.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int)

        With LanCcBancariaBO
            ' A zero key in the BO is bound as NULL, following the same mapping as
            ' _atualizarCheckSumDeRegistroPAF.
            If .CdPessoaUsuaria <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .NoLanCcBancaria <> 0 Then comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
        End With

        Try
            If comando.ExecuteScalar() = 0 Then valido = True
            Return valido
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the bank entries linked to one receivable record (NoReceita).
    ''' Unlike in _consultar, the SQL text is built without arguments and does not change with which
    ''' values are zero, but the parameters are still added only for non-zero values.
    ''' </summary>
    Private Function _consultarLancamentoBancarioReceita(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoReceita As Integer) As DbDataReader Implements ILanCcBancariaDAL._consultarLancamentoBancarioReceita
        Dim strSQL As String = LanCcBancariaDALSQL._consultarLancamentoBancarioReceitaSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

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
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the bank entries linked to one payable record (NoContaAPagar),
    ''' using the builder's _cosultarLancamentoBancarioPorContaAPagarSQL text. The SQL text is
    ''' fixed, and parameters are added only for non-zero values.
    ''' </summary>
    Private Function _cosultarLancamentoCaixaGeralPorContaAPagar(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoContaAPagar As Integer) As DbDataReader Implements ILanCcBancariaDAL._cosultarLancamentoCaixaGeralPorContaAPagar
        Dim strSQL As String = LanCcBancariaDALSQL._cosultarLancamentoBancarioPorContaAPagarSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoContaAPagar <> 0 Then
            With comando
                .Parameters.Add("@NoContaAPagar", SqlDbType.Int)
                .Parameters("@NoContaAPagar").Value = NoContaAPagar
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of the exclusion-rule query as a string, which is
    ''' Nothing when the query returns no row. The caller decides what that text means for deleting
    ''' the entry.
    ''' </summary>
    Private Function _regraQueImpedemExclusao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoLanCcBancaria As Integer) As String Implements ILanCcBancariaDAL._regraQueImpedemExclusao
        Dim strSQL As String = LanCcBancariaDALSQL._regraQueImpedemExclusaoSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        Try
            ' CStr turns the returned scalar into the method's String result, with no further
            ' check on its content.
            Return CStr(comando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _excluirLanCcBancaria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoLanCcBancaria As Integer) Implements ILanCcBancariaDAL._excluirLanCcBancaria
        Dim strSQL As String = LanCcBancariaDALSQL._excluirLanCcBancariaSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        Try
            ' The affected-row count is discarded here too, so deleting a row that no longer
            ' exists does not raise an error.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader over entries for reconciliation, filtered by bank account, date
    ''' range, OFX reconciliation code, history text and reconciled flag. The builder receives every
    ''' filter except the user code. DsHistorico is handed only to the builder, and no parameter is
    ''' added for it in this method.
    ''' </summary>
    Private Function _consultarLancamentoBancarioConciliacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdConBan As Integer, DtInicial As Date, DtFinal As Date, DsHistorico As String, CdConciliacaoOFX As Integer, IcConciliado As Boolean) As DbDataReader Implements ILanCcBancariaDAL._consultarLancamentoBancarioConciliacao
        Dim strSQL As String = LanCcBancariaDALSQL._consultarLancamentoBancarioConciliacaoSQL(CdConBan, DtInicial, DtFinal, DsHistorico, CdConciliacaoOFX, IcConciliado)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The account and OFX codes follow the zero-means-absent rule, so both are bound only when
        ' the builder was given non-zero values for them.
        If CdConBan <> 0 Then
            With comando
                .Parameters.Add("@CdConBan", SqlDbType.Int)
                .Parameters("@CdConBan").Value = CdConBan
            End With
        End If
        If CdConciliacaoOFX <> 0 Then
            With comando
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If
        ' As in _consultar, the date range needs both ends; if one is left as Date.MinValue, no
        ' date parameter is added.
        If DtInicial <> Date.MinValue AndAlso DtFinal <> Date.MinValue Then
            With comando
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If
        ' The reconciled flag is always bound, whether True or False, so this method has no way to
        ' leave it unfiltered.
        With comando
            .Parameters.Add("@IcConciliado", SqlDbType.Bit)
            .Parameters("@IcConciliado").Value = IcConciliado
        End With

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks entries as reconciled under an OFX reconciliation code on DtConciliacao. The statement
    ''' and entry-number lists are passed as strings to the SQL builder rather than bound as
    ''' parameters.
    ''' </summary>
    Private Function _conciliarLancamentoBancario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdConciliacaoOFX As Integer, DtConciliacao As Date, DsListExtratos As String, DsListNoLancamentos As String) As Boolean Implements ILanCcBancariaDAL._conciliarLancamentoBancario
        Dim strSQL As String = LanCcBancariaDALSQL._conciliarLancamentoBancarioSQL(CdConciliacaoOFX, DsListExtratos, DsListNoLancamentos)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdConciliacaoOFX <> 0 Then
            With comando
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If
        With comando
            ' The reconciliation date is always bound, even when it is Date.MinValue.
            .Parameters.Add("@DtConciliacao", SqlDbType.Date)
            .Parameters("@DtConciliacao").Value = DtConciliacao
        End With

        Try
            ' True means at least one row was affected; for example, lists that match no entry
            ' give 0 rows and return False.
            If comando.ExecuteNonQuery() > 0 Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reverses reconciliation for the entry numbers listed in DsListNoLancBancario under the given
    ''' OFX code. As with _conciliarLancamentoBancario, the list goes into the SQL builder, and the
    ''' result is True when the statement reports at least one affected row.
    ''' </summary>
    Private Function _desconciliarLancamentoBancario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdConciliacaoOFX As Integer, DsListNoLancBancario As String) As Boolean Implements ILanCcBancariaDAL._desconciliarLancamentoBancario
        Dim strSQL As String = LanCcBancariaDALSQL._desconciliarLancamentoBancarioSQL(CdConciliacaoOFX, DsListNoLancBancario)
        Dim comando As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The OFX code is bound only when non-zero, while the builder received it regardless of
        ' its value.
        If CdConciliacaoOFX <> 0 Then
            With comando
                .Parameters.Add("@CdConciliacaoOFX", SqlDbType.Int)
                .Parameters("@CdConciliacaoOFX").Value = CdConciliacaoOFX
            End With
        End If

        Try
            If comando.ExecuteNonQuery() > 0 Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Métodos Privados do DAL"
    ''' <summary>
    ''' Builds the insert command with all seventeen parameters declared but no values; _incluir
    ''' fills the values afterwards by name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim comando As SqlCommand
        Dim strSQL As String = LanCcBancariaDALSQL._consultarSQLInsert
        comando = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        ' For VarChar parameters, SqlClient truncates values longer than the declared size, so a
        ' history text over 200 characters is cut to 200, an Id_Lancamento to 10 and a payee name
        ' to 50.
        comando.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
        ' The planned date is typed Date and the realized date DateTime, so only the realized date
        ' keeps its time of day.
        comando.Parameters.Add("@Dt_LanPrevisto", SqlDbType.Date, 10, "Dt_LanPrevisto")
        comando.Parameters.Add("@Dt_LanRealizado", SqlDbType.DateTime, 10, "Dt_LanRealizado")
        comando.Parameters.Add("@Ic_Conciliado", SqlDbType.Bit, 6, "Ic_Conciliado")
        comando.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
        comando.Parameters.Add("@Nm_Favorecido", SqlDbType.VarChar, 50, "Nm_Favorecido")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        comando.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        comando.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        comando.Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.Int, 10, "Cd_ConciliacaoOFX")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert helper for the update text. Both lists must
    ''' match the assignments in _incluir and _alterar, name for name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim comando As SqlCommand
        Dim strSQL As String = LanCcBancariaDALSQL._consultarSQLUpdate
        comando = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        comando.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        comando.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
        comando.Parameters.Add("@Dt_LanPrevisto", SqlDbType.Date, 10, "Dt_LanPrevisto")
        comando.Parameters.Add("@Dt_LanRealizado", SqlDbType.DateTime, 10, "Dt_LanRealizado")
        comando.Parameters.Add("@Ic_Conciliado", SqlDbType.Bit, 6, "Ic_Conciliado")
        comando.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_Lancamento", SqlDbType.VarChar, 10, "Id_Lancamento")
        comando.Parameters.Add("@Nm_Favorecido", SqlDbType.VarChar, 50, "Nm_Favorecido")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        comando.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        comando.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")
        comando.Parameters.Add("@Cd_ConciliacaoOFX", SqlDbType.Int, 10, "Cd_ConciliacaoOFX")

        Return comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, with no values. _excluir assigns the values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As DbCommand
        Dim comando As SqlCommand
        Dim strSQL As String = LanCcBancariaDALSQL._consultarSQLDelete
        comando = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

        Return comando
    End Function

    ''' <summary>
    ''' Retorna o comando para atualizar o checksum
    ''' </summary>
    ''' <param name="conexao">A conexão a que o comando deve pertencer. </param>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        ' The checksum update text takes only the key pair, so only two parameters are declared
        ' here, and _atualizarCheckSumDeRegistroPAF fills their values.
        Dim strSQL As String = LanCcBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

        Return comando
    End Function

    ''' <summary>
    ''' Retorna o comando para atualizar o a tabela de PAF
    ''' </summary>
    ''' <param name="conexao">A conexão a que o comando deve pertencer. </param>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        ' The table-level statement takes no parameters, so the command is returned ready to
        ' execute.
        Dim strSQL As String = LanCcBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(strSQL, conexao)
    End Function

#End Region

End Class
