' Reads and writes credit rows in SQL Server, each identified by a user code plus two year/month
' pairs, and maintains checksum values for single rows and for the whole table. Query methods take
' their SQL text from CreditoPISDALSQL and then add one SqlParameter for each key that is
' non-zero, because an Integer equal to Nothing is 0. Write methods instead get a command from a
' private factory that declares every parameter up front, then fill each one, sending DBNull where
' a value is absent. All commands run on BDados.Conexao, which the caller supplies and manages,
' and every executing method rethrows a SqlException as ExecuteSqlException with a message built
' from the command and the error.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Runtime.CompilerServices

''' <summary>
''' The members are Private and bound only through Implements, so callers reach them solely through
''' an ICreditoPISDAL reference; the class keeps no state of its own between calls.
''' </summary>
Public Class CreditoPISDALSqlServer
    Implements ICreditoPISDAL

    ''' <summary>
    ''' Returns a reader over the rows that match whichever of the five keys are non-zero. A key
    ''' left at its default of 0 is treated as "no filter", so a real key value of 0 cannot be
    ''' searched for.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoAnoApuracao As Integer = Nothing, Optional ByVal NoAnoCredito As Integer = Nothing, Optional ByVal NoMesApuracao As Integer = Nothing, Optional ByVal NoMesCredito As Integer = Nothing) As Common.DbDataReader Implements ICreditoPISDAL._consultar
        Dim SQL As String
        ' The builder receives the same five values that decide below which parameters get added,
        ' so the SQL text and the parameter set must agree on which filters are present; the names
        ' here use no underscore (@CdPessoaUsuaria), unlike the insert and update commands.
        SQL = CreditoPISDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' Example: CdPessoaUsuaria = 7, NoMesApuracao = 3 and the rest 0 add exactly two
        ' parameters, @CdPessoaUsuaria = 7 and @NoMesApuracao = 3; the other three are never
        ' declared on the command.
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoAnoApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If Not NoAnoCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If Not NoMesApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If Not NoMesCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters("@NoMesCredito").Value = NoMesCredito
            End With
        End If

        ' A SqlException is wrapped so the raised error carries the command text and parameter
        ' values alongside the server message; the original exception is kept as the inner
        ' exception.
        Try
            ' The reader is handed back still open on BDados.Conexao, so the caller owns it and
            ' has to close it when done.
            Return Comando.ExecuteReader
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same parameter logic as _consultar, but the SQL comes from _obterSQLSelect; a zero key is
    ''' likewise left out of the parameter set rather than sent as 0.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Common.DbDataReader Implements ICreditoPISDAL._obter
        Dim SQL As String
        ' As in _consultar, the builder sees the same key values, so text and parameters stay in
        ' step only while both treat 0 as absent.
        SQL = CreditoPISDALSQL._obterSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoAnoApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If Not NoAnoCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If Not NoMesApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If Not NoMesCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters("@NoMesCredito").Value = NoMesCredito
            End With
        End If

        Try
            ' The open reader is returned to the caller, who must close it.
            Return Comando.ExecuteReader
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the fields of CreditoPISBO. Every parameter the insert SQL can use is
    ''' declared by _consultarComandoIncluir, then each one is set here, either to the field value
    ''' or to DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO) Implements ICreditoPISDAL._incluir
        Dim Comando As Common.DbCommand
        With BDados
            ' The factory must run first: the assignments below look parameters up by name, and a
            ' name the factory did not declare would raise an error instead of adding it.
            Comando = _consultarComandoIncluir(.Conexao)
        End With

        With CreditoPISBO
            ' Integer keys use "= Nothing", i.e. 0, as the absent marker: NoMesCredito = 0 is
            ' stored as NULL, not 0. The other fields are tested with IsDBNull, so for them only
            ' DBNull counts as absent.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull, so a flag or amount that holds any other value,
            ' including 0 or False, is sent as that value.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NoAnoApuracao = Nothing Then
                Comando.Parameters("@No_AnoApuracao").Value = .NoAnoApuracao
            Else
                Comando.Parameters("@No_AnoApuracao").Value = Convert.DBNull
            End If
            If Not .NoAnoCredito = Nothing Then
                Comando.Parameters("@No_AnoCredito").Value = .NoAnoCredito
            Else
                Comando.Parameters("@No_AnoCredito").Value = Convert.DBNull
            End If
            If Not .NoMesApuracao = Nothing Then
                Comando.Parameters("@No_MesApuracao").Value = .NoMesApuracao
            Else
                Comando.Parameters("@No_MesApuracao").Value = Convert.DBNull
            End If
            If Not .NoMesCredito = Nothing Then
                Comando.Parameters("@No_MesCredito").Value = .NoMesCredito
            Else
                Comando.Parameters("@No_MesCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCredito) Then
                Comando.Parameters("@Vl_Credito").Value = .VlCredito
            Else
                Comando.Parameters("@Vl_Credito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoDisponivelParaUtilizacao) Then
                Comando.Parameters("@Vl_CreditoDisponivelParaUtilizacao").Value = .VlCreditoDisponivelParaUtilizacao
            Else
                Comando.Parameters("@Vl_CreditoDisponivelParaUtilizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoExtemporaneo) Then
                Comando.Parameters("@Vl_CreditoExtemporaneo").Value = .VlCreditoExtemporaneo
            Else
                Comando.Parameters("@Vl_CreditoExtemporaneo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
            Else
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoUtilizadoEmPeriodosAnteriores) Then
                Comando.Parameters("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = .VlCreditoUtilizadoEmPeriodosAnteriores
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoUtilizadoNessePeriodo) Then
                Comando.Parameters("@Vl_CreditoUtilizadoNessePeriodo").Value = .VlCreditoUtilizadoNessePeriodo
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoNessePeriodo").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is discarded, so the method reports nothing about whether a
            ' row was written; only an exception signals failure.
            Comando.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row from CreditoPISBO using the same twelve parameters and the same absent-value
    ''' rules as _incluir, including the key columns, which the update SQL receives alongside the
    ''' amounts.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO) Implements ICreditoPISDAL._alterar
        Dim Comando As Common.DbCommand
        With BDados
            ' Parameters are declared by the factory before any is assigned by name below.
            Comando = _consultarComandoAtualizar(.Conexao)
        End With

        With CreditoPISBO
            ' A zero key becomes NULL here too, so a BO with a key left at 0 sends NULL for that
            ' key.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NoAnoApuracao = Nothing Then
                Comando.Parameters("@No_AnoApuracao").Value = .NoAnoApuracao
            Else
                Comando.Parameters("@No_AnoApuracao").Value = Convert.DBNull
            End If
            If Not .NoAnoCredito = Nothing Then
                Comando.Parameters("@No_AnoCredito").Value = .NoAnoCredito
            Else
                Comando.Parameters("@No_AnoCredito").Value = Convert.DBNull
            End If
            If Not .NoMesApuracao = Nothing Then
                Comando.Parameters("@No_MesApuracao").Value = .NoMesApuracao
            Else
                Comando.Parameters("@No_MesApuracao").Value = Convert.DBNull
            End If
            If Not .NoMesCredito = Nothing Then
                Comando.Parameters("@No_MesCredito").Value = .NoMesCredito
            Else
                Comando.Parameters("@No_MesCredito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCredito) Then
                Comando.Parameters("@Vl_Credito").Value = .VlCredito
            Else
                Comando.Parameters("@Vl_Credito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoDisponivelParaUtilizacao) Then
                Comando.Parameters("@Vl_CreditoDisponivelParaUtilizacao").Value = .VlCreditoDisponivelParaUtilizacao
            Else
                Comando.Parameters("@Vl_CreditoDisponivelParaUtilizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoExtemporaneo) Then
                Comando.Parameters("@Vl_CreditoExtemporaneo").Value = .VlCreditoExtemporaneo
            Else
                Comando.Parameters("@Vl_CreditoExtemporaneo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoPeriodoFuturo) Then
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = .VlCreditoPeriodoFuturo
            Else
                Comando.Parameters("@Vl_CreditoPeriodoFuturo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoUtilizadoEmPeriodosAnteriores) Then
                Comando.Parameters("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = .VlCreditoUtilizadoEmPeriodosAnteriores
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoEmPeriodosAnteriores").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCreditoUtilizadoNessePeriodo) Then
                Comando.Parameters("@Vl_CreditoUtilizadoNessePeriodo").Value = .VlCreditoUtilizadoNessePeriodo
            Else
                Comando.Parameters("@Vl_CreditoUtilizadoNessePeriodo").Value = Convert.DBNull
            End If
        End With

        Try
            ' The row count is ignored, so an update that matches no row completes without error.
            Comando.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the five key values. Unlike _incluir and _alterar, the keys are assigned directly
    ''' with no zero test, so a key of 0 is sent as the number 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) Implements ICreditoPISDAL._excluir
        Dim Comando As Common.DbCommand
        With BDados
            ' The factory declares the five key parameters; the values are set in the block that
            ' follows.
            Comando = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        End With
        With Comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_AnoApuracao").Value = NoAnoApuracao
            .Parameters("@No_AnoCredito").Value = NoAnoCredito
            .Parameters("@No_MesApuracao").Value = NoMesApuracao
            .Parameters("@No_MesCredito").Value = NoMesCredito
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the select built by _existeSQLSelect returns a non-empty first value, using
    ''' the same omit-when-zero parameter rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Boolean Implements ICreditoPISDAL._existe
        Dim SQL As String
        SQL = CreditoPISDALSQL._existeSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' The scalar result is read into a String, so any type of first-column value is converted
        ' to text before the test.
        Dim IcSucesso As String


        ' Only non-zero keys become parameters; a key of 0 is left out, in step with the values
        ' passed to the SQL builder above.
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoAnoApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If Not NoAnoCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If Not NoMesApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If Not NoMesCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters("@NoMesCredito").Value = NoMesCredito
            End With
        End If

        Try
            ' When the query returns no rows ExecuteScalar gives Nothing, and in Visual Basic
            ' Nothing compares equal to String.Empty, so that case yields False; a value such as 1
            ' becomes "1" and yields True.
            IcSucesso = Comando.ExecuteScalar
            If Not IcSucesso = String.Empty Then
                Return True
            End If
            Return False

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value produced by the identifier select; no arithmetic happens here, so
    ''' any computing of a next value belongs to the SQL text.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICreditoPISDAL._consultarIdentificador
        Dim ProximoID As Integer

        Dim SQL As String
        SQL = CreditoPISDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The scalar object is converted to Integer on assignment; a result of Nothing (no
            ' rows) converts to 0.
            ProximoID = Comando.ExecuteScalar
            Return ProximoID
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number stored for the row identified by the non-zero keys, or 0 when
    ''' there is none.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Integer Implements ICreditoPISDAL._obterNoCheckSum
        Dim SQL As String
        SQL = CreditoPISDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' As elsewhere, a zero key adds no parameter and is also passed as 0 to the SQL builder.
        If Not CdPessoaUsuaria = Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoAnoApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoApuracao", SqlDbType.Int)
                .Parameters("@NoAnoApuracao").Value = NoAnoApuracao
            End With
        End If

        If Not NoAnoCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoAnoCredito", SqlDbType.Int)
                .Parameters("@NoAnoCredito").Value = NoAnoCredito
            End With
        End If

        If Not NoMesApuracao = Nothing Then
            With Comando
                .Parameters.Add("@NoMesApuracao", SqlDbType.Int)
                .Parameters("@NoMesApuracao").Value = NoMesApuracao
            End With
        End If

        If Not NoMesCredito = Nothing Then
            With Comando
                .Parameters.Add("@NoMesCredito", SqlDbType.Int)
                .Parameters("@NoMesCredito").Value = NoMesCredito
            End With
        End If

        Try
            ' A NULL column value comes back as DBNull and maps to 0. A query that finds no row
            ' returns Nothing instead, which is not DBNull, and the converted return below also
            ' gives 0 for it.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return (0)
            Else
                ' The query is executed a second time here, and its result is converted to Integer
                ' for the return value.
                Return Comando.ExecuteScalar
            End If
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the update that refreshes the stored checksum of one row, identified by the five keys
    ''' of CreditoPISBO; nothing is read back.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO) Implements ICreditoPISDAL._atualizarCheckSumDeRegistroPAF


        Dim Comando As Common.DbCommand
        With BDados
            ' The factory declares the five key parameters that the block below fills by name.
            Comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With CreditoPISBO
            ' Zero keys become NULL, matching how _incluir stores them, so a row inserted with a
            ' NULL key is addressed with NULL here as well.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .NoAnoApuracao = Nothing Then
                Comando.Parameters("@No_AnoApuracao").Value = .NoAnoApuracao
            Else
                Comando.Parameters("@No_AnoApuracao").Value = Convert.DBNull
            End If
            If Not .NoAnoCredito = Nothing Then
                Comando.Parameters("@No_AnoCredito").Value = .NoAnoCredito
            Else
                Comando.Parameters("@No_AnoCredito").Value = Convert.DBNull
            End If
            If Not .NoMesApuracao = Nothing Then
                Comando.Parameters("@No_MesApuracao").Value = .NoMesApuracao
            Else
                Comando.Parameters("@No_MesApuracao").Value = Convert.DBNull
            End If
            If Not .NoMesCredito = Nothing Then
                Comando.Parameters("@No_MesCredito").Value = .NoMesCredito
            Else
                Comando.Parameters("@No_MesCredito").Value = Convert.DBNull
            End If
        End With

        Try
            ' The row count is ignored; a key set that matches nothing raises no error.
            Comando.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICreditoPISDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As Common.DbCommand

        With BDados
            Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level validation query and treats a scalar result of 0 as valid; any other
    ''' number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICreditoPISDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String
        SQL = CreditoPISDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' ValComp starts False, so only an exact 0 from the query flips it to True.
        Dim ValComp As Boolean = False

        Try
            ' The comparison is late-bound on the returned object; for example, a result of 0
            ' returns True and a result of 3 returns False.
            If Comando.ExecuteScalar = 0 Then
                ValComp = True
            End If
            Return ValComp
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one row's checksum: the query must yield 0 for the row to count as valid.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO) As Boolean Implements ICreditoPISDAL._validarCheckSumDeRegistroPAF

        Dim SQL As String
        SQL = CreditoPISDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' A Boolean that is never assigned is False, so any result other than 0 returns False.
        Dim ValComp As Boolean

        With CreditoPISBO
            ' Parameters are added with AddWithValue and only for non-zero keys, so a zero key is
            ' omitted entirely rather than sent as NULL as in the checksum update. If the SQL
            ' names an omitted parameter the server rejects it, and the SqlException is wrapped
            ' below.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            End If

            If Not .NoAnoApuracao = Nothing Then
                Comando.Parameters.AddWithValue("@No_AnoApuracao", .NoAnoApuracao)
            End If

            If Not .NoAnoCredito = Nothing Then
                Comando.Parameters.AddWithValue("@No_AnoCredito", .NoAnoCredito)
            End If

            If Not .NoMesApuracao = Nothing Then
                Comando.Parameters.AddWithValue("@No_MesApuracao", .NoMesApuracao)
            End If

            If Not .NoMesCredito = Nothing Then
                Comando.Parameters.AddWithValue("@No_MesCredito", .NoMesCredito)
            End If

        End With
        Try
            ' Example: a scalar of 0 returns True, a scalar of 2 returns False.
            If Comando.ExecuteScalar = 0 Then
                ValComp = True
            End If
            Return ValComp
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, exSql), exSql)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with all twelve parameters declared but no values, so _incluir can
    ''' assign each by name; it is returned as DbCommand.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Comando As SqlCommand
        Dim SQL As String
        SQL = CreditoPISDALSQL._consultarSQLInsert()
        Comando = New SqlCommand(SQL, conexao)

        With Comando
            ' The fourth argument maps each parameter to a source column, which only a data
            ' adapter would read; _incluir sets Value itself. Size is given for every type,
            ' including Int and Bit.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
            .Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
            .Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
            .Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
            .Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
            .Parameters.Add("@Vl_CreditoDisponivelParaUtilizacao", SqlDbType.Decimal, 15, "Vl_CreditoDisponivelParaUtilizacao")
            .Parameters.Add("@Vl_CreditoExtemporaneo", SqlDbType.Decimal, 15, "Vl_CreditoExtemporaneo")
            .Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
            .Parameters.Add("@Vl_CreditoUtilizadoEmPeriodosAnteriores", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoEmPeriodosAnteriores")
            .Parameters.Add("@Vl_CreditoUtilizadoNessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoNessePeriodo")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Same parameter list as the insert command, over the update SQL, so _alterar can use the same
    ''' assignments as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Comando As SqlCommand
        Dim SQL As String
        SQL = CreditoPISDALSQL._consultarSQLUpdate()
        Comando = New SqlCommand(SQL, conexao)

        With Comando
            ' Names here carry an underscore (@Cd_PessoaUsuaria), which must match the update SQL,
            ' unlike the select parameters built in _consultar.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
            .Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
            .Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
            .Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
            .Parameters.Add("@Vl_Credito", SqlDbType.Decimal, 15, "Vl_Credito")
            .Parameters.Add("@Vl_CreditoDisponivelParaUtilizacao", SqlDbType.Decimal, 15, "Vl_CreditoDisponivelParaUtilizacao")
            .Parameters.Add("@Vl_CreditoExtemporaneo", SqlDbType.Decimal, 15, "Vl_CreditoExtemporaneo")
            .Parameters.Add("@Vl_CreditoPeriodoFuturo", SqlDbType.Decimal, 15, "Vl_CreditoPeriodoFuturo")
            .Parameters.Add("@Vl_CreditoUtilizadoEmPeriodosAnteriores", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoEmPeriodosAnteriores")
            .Parameters.Add("@Vl_CreditoUtilizadoNessePeriodo", SqlDbType.Decimal, 15, "Vl_CreditoUtilizadoNessePeriodo")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Declares the five key parameters of the delete command; the key values passed in are
    ''' assigned afterward by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Common.DbCommand
        Dim Comando As SqlCommand
        Dim SQL As String
        SQL = CreditoPISDALSQL._consultarSQLDelete()
        Comando = New SqlCommand(SQL, conexao)

        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
            .Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
            .Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
            .Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Prepares the per-row checksum update with its five key parameters declared and unset;
    ''' _atualizarCheckSumDeRegistroPAF supplies the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Comando As SqlCommand
        Dim SQL As String
        SQL = CreditoPISDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Comando = New SqlCommand(SQL, conexao)

        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_AnoApuracao", SqlDbType.Int, 10, "No_AnoApuracao")
            .Parameters.Add("@No_AnoCredito", SqlDbType.Int, 10, "No_AnoCredito")
            .Parameters.Add("@No_MesApuracao", SqlDbType.Int, 10, "No_MesApuracao")
            .Parameters.Add("@No_MesCredito", SqlDbType.Int, 10, "No_MesCredito")
        End With

        Return Comando
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update SQL in a command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim Comando As SqlCommand
        Dim SQL As String
        SQL = CreditoPISDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Comando = New SqlCommand(SQL, conexao)
        Return Comando
    End Function

End Class
