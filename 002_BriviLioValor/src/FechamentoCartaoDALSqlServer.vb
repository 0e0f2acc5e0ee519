' Stores and reads card closing records on SQL Server. Each public method takes its SQL text from
' FechamentoCartaoDALSQL, builds a SqlCommand on the connection held by the BancoDeDados argument,
' binds typed parameters and runs the command as a reader, a scalar or a non-query. Insert, update
' and delete first get a command from a private builder that declares the parameters, then fill in
' the values by name. Lookups bind a parameter only when its argument is non-zero, non-empty or a
' set date. Every SqlException is rethrown as ExecuteSqlException, and no method here opens or
' closes the connection, so it must already be open when a method is called.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Each public member implements the IFechamentoCartaoDAL member of the same name.
''' BancoDeDados.Conexao is cast with DirectCast to SqlConnection, so it must hold a SqlConnection;
''' anything else raises InvalidCastException before any SQL is sent.
''' </summary>
Public Class FechamentoCartaoDALSqlServer
    Implements IFechamentoCartaoDAL

    ''' <summary>
    ''' Filtered search that returns an open reader. The same five arguments go to the SQL builder,
    ''' so the builder's text and the parameters bound below must agree on which filters are
    ''' present. A filter counts as absent when its integer is 0, its string is empty, or one of its
    ''' dates is unset.
    ''' </summary>
    Public Function _consultar(ByRef BDados As BancoDeDados, Optional CdFechamentoCartao As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmAdministradoraCartao As String = "", Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As DbDataReader Implements IFechamentoCartaoDAL._consultar
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSQLSelect(CdFechamentoCartao, CdPessoaUsuaria, NmAdministradoraCartao, DtInicial, DtFinal)
        ' The command has no parameters yet; each one is added below only if its filter is in use.
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        ' Zero means "no filter" for both integer keys, so a record whose key really is 0 cannot
        ' be selected by that key.
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' An empty name leaves the administrator unfiltered. The VarChar parameter has no declared
        ' size, so the provider sizes it from the value.
        If NmAdministradoraCartao <> String.Empty Then
            With comando
                .Parameters.Add("@NmAdministradoraCartao", System.Data.SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        ' The date range is applied only when both ends are set. An unset Date is Date.MinValue,
        ' so a start with no end, or an end with no start, adds neither parameter and the range is
        ' dropped.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtInicial", System.Data.SqlDbType.Date)
                .Parameters.Add("@DtFinal", System.Data.SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If
        Try
            ' ExecuteReader returns a live reader that the caller must close. While it stays open,
            ' the same connection cannot run another command unless multiple active result sets
            ' are enabled.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro builds the message from both the command and the SqlException.
            ' The SqlException is kept as the inner exception, so callers can still read its error
            ' number.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Errors that are not SqlException are rethrown with their type unchanged, for example
            ' InvalidOperationException when the connection is closed.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Reads one record by its two keys. Both keys are passed ByRef but only read. The builder
    ''' receives the same keys, so its SQL and the parameters bound below line up under the same
    ''' zero-means-absent rule.
    ''' </summary>
    Public Function _obter(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IFechamentoCartaoDAL._obter
        Dim SQL As String = FechamentoCartaoDALSQL._obterSQLSelect(CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '********************************************************************************
    ' Descrição.: Incluir
    '********************************************************************************
    Public Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO) Implements IFechamentoCartaoDAL._incluir
        ' The builder returns a command whose five parameters are already declared with their
        ' types, so the block below only assigns values. A parameter name that does not match a
        ' declared one throws IndexOutOfRangeException from the collection indexer.
        Dim comando As DbCommand
        With BDados
            comando = _consultarComandoIncluir(.Conexao)
        End With
        With FechamentoCartaoBO
            ' A zero key is written as NULL, not 0. For example, a BO with CdAdministradoraCartao
            ' = 0 is inserted with a NULL administrator.
            If Not .CdAdministradoraCartao = 0 Then
                comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                comando.Parameters("@Cd_AdministradoraCartao").Value = System.Convert.DBNull
            End If
            If Not .CdFechamentoCartao = 0 Then
                comando.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao
            Else
                comando.Parameters("@Cd_FechamentoCartao").Value = System.Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            ' An unset closing date (Date.MinValue) is written as NULL.
            If Not .DtFechamentoCartao = Nothing Then
                comando.Parameters("@Dt_FechamentoCartao").Value = .DtFechamentoCartao
            Else
                comando.Parameters("@Dt_FechamentoCartao").Value = System.Convert.DBNull
            End If
            ' IcSincronizado is sent as it is, unless it already holds DBNull, in which case
            ' DBNull is assigned.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' The row count returned by ExecuteNonQuery is ignored, so an insert that affects no
            ' row raises no error here.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '********************************************************************************
    ' Descrição.: Alterar
    '********************************************************************************
    Public Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO) Implements IFechamentoCartaoDAL._alterar
        ' Binds the fields exactly as _incluir does, but on the update statement. Both methods map
        ' zero and unset values to NULL in the same way, so a change to that mapping has to be
        ' made in both.
        Dim comando As DbCommand
        With BDados
            comando = _consultarComandoAtualizar(.Conexao)
        End With
        With FechamentoCartaoBO
            If Not .CdAdministradoraCartao = 0 Then
                comando.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
            Else
                comando.Parameters("@Cd_AdministradoraCartao").Value = System.Convert.DBNull
            End If
            If Not .CdFechamentoCartao = 0 Then
                comando.Parameters("@Cd_FechamentoCartao").Value = .CdFechamentoCartao
            Else
                comando.Parameters("@Cd_FechamentoCartao").Value = System.Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If Not .DtFechamentoCartao = Nothing Then
                comando.Parameters("@Dt_FechamentoCartao").Value = .DtFechamentoCartao
            Else
                comando.Parameters("@Dt_FechamentoCartao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is ignored, so an update that matches no row finishes without
            ' error.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '********************************************************************************
    ' Descrição.: Excluir
    '********************************************************************************
    Public Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) Implements IFechamentoCartaoDAL._excluir
        ' Deletes one record by its two keys, using the command declared by
        ' _consultarComandoExcluir.
        Dim comando As DbCommand
        With BDados
            comando = _consultarComandoExcluir(.Conexao, CdFechamentoCartao, CdPessoaUsuaria)
        End With
        ' Unlike insert and update, the keys are assigned with no zero check, so a 0 key is sent
        ' as 0 rather than NULL.
        comando.Parameters("@Cd_FechamentoCartao").Value = CdFechamentoCartao
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            ' A delete that matches no row does not raise an error, because the row count is not
            ' read.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '********************************************************************************
    ' Descrição.: Verifica se o FechamentoCartao existe
    '********************************************************************************
    Public Function _existe(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IFechamentoCartaoDAL._existe
        ' The SQL builder and the bound parameters follow the same rule as _obter: a zero key
        ' leaves its filter out.
        Dim SQL As String = FechamentoCartaoDALSQL._existeSQLSelect(CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar returns the first column of the first row, which is converted
            ' implicitly to String. When no row comes back the result is Nothing, and VB string
            ' comparison treats Nothing as equal to String.Empty, so the method returns False. A
            ' row whose first value is empty text also counts as not found.
            Dim resultado As String = comando.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' 	Descrição.: Sequence para chave primária
    ''' -----------------------------------------------------------------------------
    Public Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFechamentoCartaoDAL._consultarIdentificador
        ' Converts the scalar from _consultarSQLSelectIdentificador with CInt. If the query
        ' returns no row, CInt(Nothing) gives 0.
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSQLSelectIdentificador
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Try
            Return CInt(comando.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect for the given keys, or 0 when that value
    ''' is NULL. Zero keys leave their parameters out, as in _obter.
    ''' </summary>
    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Int32 Implements IFechamentoCartaoDAL._obterNoCheckSum
        Dim SQL As String = FechamentoCartaoDALSQL._obterNoCheckSumSQLSelect(CdFechamentoCartao, CdPessoaUsuaria)
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The query runs twice: once to test for DBNull and once to produce the returned
            ' value, so there are two round trips and the result comes from the second run. When
            ' no row comes back, the scalar is Nothing, which passes the DBNull test and converts
            ' to 0 on return.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement supplied by _obterComandoCheckSumDeRegistroPAF, which has no parameters,
    ''' and ignores the row count.
    ''' </summary>
    Public Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO) Implements IFechamentoCartaoDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand
        With BDados
            comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With
        With FechamentoCartaoBO
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Table-level counterpart: runs the parameterless statement from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF once.
    ''' </summary>
    Public Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFechamentoCartaoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand
        With BDados
            comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the scalar equals 0; any other value leaves validar False. The
    ''' comparison with 0 is late-bound, so the runtime type of the scalar decides how it is
    ''' compared.
    ''' </summary>
    Public Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFechamentoCartaoDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = FechamentoCartaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        Dim validar As Boolean = False
        Try
            If comando.ExecuteScalar = 0 Then validar = True
            Return validar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The function's own name serves as its result variable. It starts False and becomes True only
    ''' when the scalar equals 0, the same test used by the table check.
    ''' </summary>
    Public Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO) As Boolean Implements IFechamentoCartaoDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = FechamentoCartaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        With FechamentoCartaoBO
        End With
        Try
            If comando.ExecuteScalar = 0 Then _validarCheckSumDeRegistroPAF = True
            Return _validarCheckSumDeRegistroPAF
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function _consultarDataCreditoBancoSemLancamentoNoBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As DbDataReader Implements IFechamentoCartaoDAL._consultarDataCreditoBancoSemLancamentoNoBanco
        Dim SQL As String = FechamentoCartaoDALSQL._consultarDataCreditoBancoSemLancamentoNoBancoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Runs the fixed text of _fechamentoCartaoSemLancamentoNoBancoSQL. Each argument is bound only
    ''' when set: a non-zero user id and a date other than Date.MinValue.
    ''' </summary>
    Public Function _fechamentoCartaoSemLancamentoNoBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtCreditoBanco As Date) As DbDataReader Implements IFechamentoCartaoDAL._fechamentoCartaoSemLancamentoNoBanco
        Dim SQL As String = FechamentoCartaoDALSQL._fechamentoCartaoSemLancamentoNoBancoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DtCreditoBanco is bound as SqlDbType.Date, so any time of day it carries is dropped on
        ' the server side.
        If DtCreditoBanco <> Nothing Then
            With comando
                .Parameters.Add("@DtCreditoBanco", System.Data.SqlDbType.Date)
                .Parameters("@DtCreditoBanco").Value = DtCreditoBanco
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as the other fixed-text readers, with two integer keys. Either key equal to 0
    ''' is left unbound.
    ''' </summary>
    Public Function _fechamentoCartaoComLancamentoNoBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer) As DbDataReader Implements IFechamentoCartaoDAL._fechamentoCartaoComLancamentoNoBanco
        Dim SQL As String = FechamentoCartaoDALSQL._fechamentoCartaoComLancamentoNoBancoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns a reader over the fixed _dataFechamentoCartaoSemLancamentoDespesaSQL. The user id is
    ''' the only parameter and is bound only when non-zero.
    ''' </summary>
    Public Function _dataFechamentoCartaoSemLancamentoDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As DbDataReader Implements IFechamentoCartaoDAL._dataFechamentoCartaoSemLancamentoDespesa
        Dim SQL As String = FechamentoCartaoDALSQL._dataFechamentoCartaoSemLancamentoDespesaSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Pairs with the method above: a date obtained there can be passed back here. The date is
    ''' bound as SqlDbType.Date only when it is not Date.MinValue.
    ''' </summary>
    Public Function _fechamentoCartaoSemLancamentoDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtFechamentoCartao As Date) As DbDataReader Implements IFechamentoCartaoDAL._fechamentoCartaoSemLancamentoDespesa
        Dim SQL As String = FechamentoCartaoDALSQL._fechamentoCartaoSemLancamentoDespesaSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtFechamentoCartao <> Nothing Then
            With comando
                .Parameters.Add("@DtFechamentoCartao", System.Data.SqlDbType.Date)
                .Parameters("@DtFechamentoCartao").Value = DtFechamentoCartao
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Reader over _fechamentoCartaoComLancamentoDespesaSQL for one user and one closing. Zero keys
    ''' are not bound.
    ''' </summary>
    Public Function _fechamentoCartaoComLancamentoDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer) As DbDataReader Implements IFechamentoCartaoDAL._fechamentoCartaoComLancamentoDespesa
        Dim SQL As String = FechamentoCartaoDALSQL._fechamentoCartaoComLancamentoDespesaSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Four integer keys, each bound only when non-zero. A parcel number of 0 is therefore
    ''' indistinguishable from "not given".
    ''' </summary>
    Public Function _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer, CdBandeiraCartao As Integer, NoParcela As Integer) As DbDataReader Implements IFechamentoCartaoDAL._consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco
        Dim SQL As String = FechamentoCartaoDALSQL._consultarParcelaFechamentoCartaoBandeiraAoLancamentoBancoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdBandeiraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdBandeiraCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If NoParcela <> 0 Then
            With comando
                .Parameters.Add("@NoParcela", System.Data.SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If

        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Write counterpart of the query above, with NoLanCcBancaria added. A zero argument leaves its
    ''' parameter unbound instead of sending NULL, unlike _incluir. The row count is ignored.
    ''' </summary>
    Public Sub _associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer, CdBandeiraCartao As Integer, NoParcela As Integer, NoLanCcBancaria As Integer) Implements IFechamentoCartaoDAL._associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco
        Dim SQL As String = FechamentoCartaoDALSQL._associarParcelaFechamentoCartaoBandeiraAoLancamentoBancoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdBandeiraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdBandeiraCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If NoParcela <> 0 Then
            With comando
                .Parameters.Add("@NoParcela", System.Data.SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If
        ' NoLanCcBancaria follows the same rule: a value of 0 is never sent.
        If NoLanCcBancaria <> 0 Then
            With comando
                .Parameters.Add("@NoLanCcBancaria", System.Data.SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same four keys as the bank-entry lookup, but run against
    ''' _consultarParcelaFechamentoCartaoBandeiraAoItemDespesaSQL.
    ''' </summary>
    Public Function _consultarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer, CdBandeiraCartao As Integer, NoParcela As Integer) As DbDataReader Implements IFechamentoCartaoDAL._consultarParcelaFechamentoCartaoBandeiraAoItemDespesa
        Dim SQL As String = FechamentoCartaoDALSQL._consultarParcelaFechamentoCartaoBandeiraAoItemDespesaSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdBandeiraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdBandeiraCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If NoParcela <> 0 Then
            With comando
                .Parameters.Add("@NoParcela", System.Data.SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Write counterpart of the expense-item lookup above, carrying the four keys plus CdSeqDespesa
    ''' and NoItemDespesa, each bound only when non-zero.
    ''' </summary>
    Public Sub _associarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer, CdBandeiraCartao As Integer, NoParcela As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer) Implements IFechamentoCartaoDAL._associarParcelaFechamentoCartaoBandeiraAoItemDespesa
        Dim SQL As String = FechamentoCartaoDALSQL._associarParcelaFechamentoCartaoBandeiraAoItemDespesaSQL

        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        If CdBandeiraCartao <> 0 Then
            With comando
                .Parameters.Add("@CdBandeiraCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If
        If NoParcela <> 0 Then
            With comando
                .Parameters.Add("@NoParcela", System.Data.SqlDbType.Int)
                .Parameters("@NoParcela").Value = NoParcela
            End With
        End If
        If CdSeqDespesa <> 0 Then
            With comando
                .Parameters.Add("@CdSeqDespesa", System.Data.SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If
        ' NoItemDespesa, the last key, also has no parameter when it is 0.
        If NoItemDespesa <> 0 Then
            With comando
                .Parameters.Add("@NoItemDespesa", System.Data.SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If
        Try
            ' No check is made on how many rows the statement changed.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scalar is greater than zero. For example, a scalar of 3 gives True,
    ''' and 0 gives False.
    ''' </summary>
    Public Function _existeLancamentoBancarioQueFoiConciliado(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer) As Boolean Implements IFechamentoCartaoDAL._existeLancamentoBancarioQueFoiConciliado
        Dim SQL As String = FechamentoCartaoDALSQL._existeLancamentoBancarioQueFoiConciliadoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        Try
            ' contador is inferred as Object, so the comparison with 0 that follows is resolved at
            ' run time.
            Dim contador = comando.ExecuteScalar
            If contador > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' A second delete path that differs from _excluir: its parameter names have no underscore, and
    ''' each key is bound only when non-zero.
    ''' </summary>
    Public Sub _excluirFechamentoCartao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFechamentoCartao As Integer) Implements IFechamentoCartaoDAL._excluirFechamentoCartao
        Dim SQL As String = FechamentoCartaoDALSQL._excluirFechamentoCartaoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFechamentoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdFechamentoCartao", System.Data.SqlDbType.Int)
                .Parameters("@CdFechamentoCartao").Value = CdFechamentoCartao
            End With
        End If
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reader over the fixed _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronicoSQL
    ''' for one user and one daily closing date.
    ''' </summary>
    Public Function _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtFecDiario As Date) As DbDataReader Implements IFechamentoCartaoDAL._consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronicoSQL
        Dim comando As New SqlCommand(SQL, DirectCast(BDados.Conexao, SqlConnection))
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DtFecDiario is bound as DateTime, not Date like the other date filters, so its time of
        ' day is sent to the server.
        If DtFecDiario <> Nothing Then
            With comando
                .Parameters.Add("@DtFecDiario", System.Data.SqlDbType.DateTime)
                .Parameters("@DtFecDiario").Value = DtFecDiario
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    '********************************************************************************
    ' Descrição.: Comando para o insert.
    '********************************************************************************
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Declares the five insert parameters with their types, sizes and source-column names, but
        ' no values; _incluir assigns each value by name before executing. The source-column names
        ' only take effect when the command is used with a data adapter.
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSQLInsert
        Dim retorno As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        retorno.Parameters.Add("@Cd_AdministradoraCartao", System.Data.SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        retorno.Parameters.Add("@Cd_FechamentoCartao", System.Data.SqlDbType.Int, 10, "Cd_FechamentoCartao")
        retorno.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        retorno.Parameters.Add("@Dt_FechamentoCartao", System.Data.SqlDbType.Date, 10, "Dt_FechamentoCartao")
        retorno.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return retorno
    End Function
    '********************************************************************************
    ' Descrição.: Comando para o update.
    '********************************************************************************
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Declares the same parameter set as the insert builder, so _alterar can fill the update
        ' command with the same code as _incluir.
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSQLUpdate
        Dim retorno As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        retorno.Parameters.Add("@Cd_AdministradoraCartao", System.Data.SqlDbType.Int, 10, "Cd_AdministradoraCartao")
        retorno.Parameters.Add("@Cd_FechamentoCartao", System.Data.SqlDbType.Int, 10, "Cd_FechamentoCartao")
        retorno.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        retorno.Parameters.Add("@Dt_FechamentoCartao", System.Data.SqlDbType.Date, 10, "Dt_FechamentoCartao")
        retorno.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return retorno
    End Function
    '********************************************************************************
    ' Descrição.: Comando para o delete.
    '********************************************************************************
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        ' Declares only the two key parameters; _excluir assigns their values after this returns.
        Dim SQL As String = FechamentoCartaoDALSQL._consultarSQLDelete
        Dim retorno As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        retorno.Parameters.Add("@Cd_FechamentoCartao", System.Data.SqlDbType.Int, 10, "Cd_FechamentoCartao")
        retorno.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return retorno
    End Function
    ''' <summary>
    ''' Wraps _selectUpDateCheckSumDeRegistroPAFSQL in a command on the given connection, with no
    ''' parameters declared.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = FechamentoCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim retorno As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        Return retorno
    End Function
    ''' <summary>
    ''' Table-level twin of the builder above, wrapping _selectUpDateCheckSumDeTabelaPAFSQL, also
    ''' with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = FechamentoCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim retorno As New SqlCommand(SQL, DirectCast(conexao, SqlConnection))
        Return retorno
    End Function
End Class
