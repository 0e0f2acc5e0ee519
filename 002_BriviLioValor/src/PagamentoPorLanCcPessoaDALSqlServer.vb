' Reads, writes and checksums rows keyed by a payment code, a person code, a user-person code, a
' launch date and a launch number, using SQL text supplied by PagamentoPorLanCcPessoaDALSQL.
' Private helpers build SqlCommand objects with named parameters, and the public methods fill
' those parameters from a PagamentoPorLanCcPessoaBO or from loose arguments before running them on
' BDados.Conexao. A key of zero or a default date means "no value": read methods leave that
' parameter out, while write methods send DBNull instead. Every public method converts a
' SqlException into an ExecuteSqlException whose message merges the SQL and its parameter values.
' Methods returning a DbDataReader leave it open, so the caller owns it and must close it before
' the connection runs another command.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Has no fields, so each call is independent and all shared state lives in the connection carried
''' by the BancoDeDados argument.
''' </summary>
Public Class PagamentoPorLanCcPessoaDALSqlServer
    Implements IPagamentoPorLanCcPessoaDAL

#Region "Métodos Private"

    ''' <summary>
    ''' Builds the insert command with six parameters, which _incluir then fills. The fourth
    ''' argument of each Add is a source column name, which matters only when the command is used by
    ''' a data adapter, because here the values are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._consultarSQLInsert

        Dim cmd As New SqlCommand(sql, conexao)

        ' These names must match both the placeholders in the insert SQL and the lookups in
        ' _incluir, so renaming one means renaming it in all three places.
        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        ' Ic_Sincronizado is the only non-key column, and it is carried by the insert and update
        ' commands only, not by the delete or checksum commands.
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")

        Return cmd

    End Function


    ''' <summary>
    ''' Declares the same six parameters as the insert command, so _alterar can fill it exactly as
    ''' _incluir does. Which of them form the WHERE clause and which are SET is decided by the SQL
    ''' text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")

        Return cmd

    End Function


    ''' <summary>
    ''' Receives the five key values but only declares parameters for them. _excluir assigns the
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdPagamento As Integer,
                                              ByRef CdPessoa As Integer,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef DtLancamento As DateTime,
                                              ByRef NoLancamentoCcPessoa As Integer) As DbCommand

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._consultarSQLDelete

        Dim cmd As New SqlCommand(sql, conexao)

        ' Only the five key columns are declared here, with no Ic_Sincronizado, because a delete
        ' needs just the row's identity.
        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")

        Return cmd

    End Function

    '_obterComandoCheckSumDeRegistroPAF Soma de verificação
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        ' Builds the per-record checksum command with the five key parameters, named with
        ' underscores like the write commands. _atualizarCheckSumDeRegistroPAF supplies the
        ' values.
        Dim stSql As String = PagamentoPorLanCcPessoaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlCommand = New SqlCommand(stSql, conexao)

        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")

        Return cmd

    End Function

    '_obterComandoAtualizarCheckSumDeTabelaPAF Soma de verificação
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        ' The table-level checksum SQL takes no parameters, so the command is returned without
        ' any.
        Dim stSql As String = PagamentoPorLanCcPessoaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL


        Return New SqlCommand(stSql, conexao)

    End Function


#End Region


#Region "Métodos Public"

    Public Function _consultar(ByRef BDados As BancoDeDados,
                               Optional ByVal CdPagamento As Integer = 0,
                               Optional ByVal CdPessoa As Integer = 0,
                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal DtLancamento As DateTime = Nothing,
                               Optional ByVal NoLancamentoCcPessoa As Integer = 0) As DbDataReader Implements IPagamentoPorLanCcPessoaDAL._consultar

        ' The read queries use parameter names without underscores (@CdPagamento), unlike the
        ' write commands (@Cd_Pagamento), so they must line up with the placeholders this builder
        ' emits.
        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._consultarSQLSelect(CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If

        If CdPessoa <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' For a DateTime, Nothing is the type's default value (DateTime.MinValue), so this test
        ' means "a date was given". That default lies below the range a SQL DateTime can hold.
        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        If NoLancamentoCcPessoa <> 0 Then
            With cmd
                .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
                .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
            End With
        End If

        ' The reader is returned still open and keeps the connection busy until the caller closes
        ' it. A SqlException is wrapped with the SQL and parameter text for diagnosis, and any
        ' other exception is thrown again as it is.
        Try
            Return cmd.ExecuteReader()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Works like _consultar but takes every key as a required argument and gets its SQL from
    ''' _obterSQLSelect. A zero or default-date argument still drops that filter, so a call with all
    ''' keys zero adds no parameters.
    ''' </summary>
    Public Function _obter(ByRef BDados As BancoDeDados,
                           ByRef CdPagamento As Integer,
                           ByRef CdPessoa As Integer,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef DtLancamento As DateTime,
                           ByRef NoLancamentoCcPessoa As Integer) As DbDataReader Implements IPagamentoPorLanCcPessoaDAL._obter

        ' Both this builder and the checks below read the same argument values, so the set of
        ' placeholders in the SQL and the set of parameters added stay in step.
        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._obterSQLSelect(CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If

        If CdPessoa <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        If NoLancamentoCcPessoa <> 0 Then
            With cmd
                .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
                .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Copies the business object's values into the insert command. Each zero key or default date
    ''' becomes DBNull, so the column is written as NULL. For example, CdPessoaUsuaria = 0 stores
    ''' NULL, not 0.
    ''' </summary>
    Public Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) Implements IPagamentoPorLanCcPessoaDAL._incluir

        Dim cmd As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With PagamentoPorLanCcPessoaBO

            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = DBNull.Value
            End If

            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtLancamento <> Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value
            End If

            ' Ic_Sincronizado is tested with IsDBNull rather than against zero, so False or 0 are
            ' sent as they are, and only an explicit DBNull.Value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoLancamentoCcPessoa <> 0 Then
                cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
            Else
                cmd.Parameters("@No_LancamentoCcPessoa").Value = DBNull.Value
            End If

        End With

        ' The rows-affected count from ExecuteNonQuery is discarded, so the caller gets no sign of
        ' how many rows the statement touched.
        Try
            cmd.ExecuteNonQuery()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Fills the update command with exactly the same mapping as _incluir, with zero or the default
    ''' date becoming DBNull. Because the affected-row count is ignored, an update that matches no
    ''' row returns without error.
    ''' </summary>
    Public Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) Implements IPagamentoPorLanCcPessoaDAL._alterar

        Dim cmd As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With PagamentoPorLanCcPessoaBO

            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = DBNull.Value
            End If

            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtLancamento <> Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If .NoLancamentoCcPessoa <> 0 Then
                cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
            Else
                cmd.Parameters("@No_LancamentoCcPessoa").Value = DBNull.Value
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Unlike the insert and update paths, the key values are assigned with no zero-to-DBNull
    ''' conversion. A zero key is sent as 0, and the date is sent exactly as passed.
    ''' </summary>
    Public Sub _excluir(ByRef BDados As BancoDeDados,
                        ByRef CdPagamento As Integer,
                        ByRef CdPessoa As Integer,
                        ByRef CdPessoaUsuaria As Integer,
                        ByRef DtLancamento As DateTime,
                        ByRef NoLancamentoCcPessoa As Integer) Implements IPagamentoPorLanCcPessoaDAL._excluir

        ' The key values are passed to the helper, but they are applied only by the assignments
        ' below.
        Dim cmd As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa)

        cmd.Parameters("@Cd_Pagamento").Value = CdPagamento
        cmd.Parameters("@Cd_Pessoa").Value = CdPessoa
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Dt_Lancamento").Value = DtLancamento
        cmd.Parameters("@No_LancamentoCcPessoa").Value = NoLancamentoCcPessoa

        Try
            cmd.ExecuteNonQuery()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value. Parameters are added
    ''' under the same zero and default-date rules as _consultar, so an argument left at zero widens
    ''' the match.
    ''' </summary>
    Public Function _existe(ByRef BDados As BancoDeDados,
                            ByRef CdPagamento As Integer,
                            ByRef CdPessoa As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef DtLancamento As DateTime,
                            ByRef NoLancamentoCcPessoa As Integer) As Boolean Implements IPagamentoPorLanCcPessoaDAL._existe

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._existeSQLSelect(CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Holds the scalar as text so that a missing row and a present value can both be tested
        ' with one string comparison.
        Dim resultado As String

        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If

        If CdPessoa <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        If NoLancamentoCcPessoa <> 0 Then
            With cmd
                .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
                .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when the query yields no row, and CStr(Nothing) is an
            ' empty string, so no row gives False. A row whose first value is, for example, 5
            ' becomes "5" and gives True.
            resultado = CStr(cmd.ExecuteScalar())
            If resultado <> String.Empty Then
                Return True
            End If
            Return False
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs a parameterless query and converts its first value with CInt. In VB, CInt(Nothing) is
    ''' 0, so an empty result set yields 0.
    ''' </summary>
    Public Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPagamentoPorLanCcPessoaDAL._consultarIdentificador

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the checksum number for the row picked by the given keys, using the same
    ''' optional-filter rules as _consultar.
    ''' </summary>
    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                     ByRef CdPagamento As Integer,
                                     ByRef CdPessoa As Integer,
                                     ByRef CdPessoaUsuaria As Integer,
                                     ByRef DtLancamento As DateTime,
                                     ByRef NoLancamentoCcPessoa As Integer) As Integer Implements IPagamentoPorLanCcPessoaDAL._obterNoCheckSum

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._obterNoCheckSumSQLSelect(CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdPagamento", SqlDbType.Int)
                .Parameters("@CdPagamento").Value = CdPagamento
            End With
        End If

        If CdPessoa <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLancamento <> Nothing Then
            With cmd
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If

        If NoLancamentoCcPessoa <> 0 Then
            With cmd
                .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
                .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
            End With
        End If

        Try
            ' The query is executed twice, once to test for DBNull and again to convert the value,
            ' so both runs must see the same data. A NULL result returns 0, and no row at all also
            ' returns 0, because IsDBNull(Nothing) is False and CInt(Nothing) is 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            End If
            Return CInt(cmd.ExecuteScalar())
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Fills the per-record checksum command from the business object's five key values, with zero
    ''' or the default date becoming DBNull. Ic_Sincronizado is not sent.
    ''' </summary>
    Public Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) Implements IPagamentoPorLanCcPessoaDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With PagamentoPorLanCcPessoaBO

            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = DBNull.Value
            End If

            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtLancamento <> Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value
            End If

            If .NoLancamentoCcPessoa <> 0 Then
                cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
            Else
                cmd.Parameters("@No_LancamentoCcPessoa").Value = DBNull.Value
            End If

        End With

        ' As with the other writes, the affected-row count is not checked, so a key that matches
        ' no row passes silently.
        Try
            cmd.ExecuteNonQuery()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the parameterless table-level checksum statement on the caller's connection.
    ''' </summary>
    Public Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPagamentoPorLanCcPessoaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's single value equals 0, and any other number
    ''' gives False.
    ''' </summary>
    Public Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPagamentoPorLanCcPessoaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim resultado As Boolean = False

        Try
            ' ExecuteScalar returns Object, so this comparison is late-bound. A Nothing result
            ' from an empty result set is compared as 0 and so also yields True.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds its command inline rather than through a private helper, but with the same five key
    ''' parameters and the same zero-to-DBNull mapping as _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Public Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) As Boolean Implements IPagamentoPorLanCcPessoaDAL._validarCheckSumDeRegistroPAF

        Dim sql As String = PagamentoPorLanCcPessoaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Starts as False, the Boolean default, so the method returns True only when the check
        ' below succeeds.
        Dim resultado As Boolean

        cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
        cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")

        With PagamentoPorLanCcPessoaBO
            If .CdPagamento <> 0 Then
                cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
            Else
                cmd.Parameters("@Cd_Pagamento").Value = DBNull.Value
            End If

            If .CdPessoa <> 0 Then
                cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                cmd.Parameters("@Cd_Pessoa").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtLancamento <> Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = DBNull.Value
            End If

            If .NoLancamentoCcPessoa <> 0 Then
                cmd.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
            Else
                cmd.Parameters("@No_LancamentoCcPessoa").Value = DBNull.Value
            End If

        End With

        Try
            ' As in the table check, the late-bound comparison with 0 is the whole test: 0 means
            ' the stored record checksum matched, and any other value returns False.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch bde As SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, bde), bde)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


End Class
