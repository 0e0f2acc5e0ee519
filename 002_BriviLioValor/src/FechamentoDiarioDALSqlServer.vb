' Reads and writes daily closing records for one user-person code in SQL Server, and runs two
' stored procedures over a date range. Most methods get their SQL text from
' FechamentoDiarioDALSQL, bind only the parameters that were supplied, and execute on the
' connection held by the BancoDeDados passed in. Insert and update first get a command whose six
' column parameters are already declared by a private helper, then fill each one from the business
' object. Every SqlException is rethrown as ExecuteSqlException, with a message built from the
' command and the error. Readers are returned open and are not closed here.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Private but implements IFechamentoDiarioDAL, so callers can reach this code only
''' through an interface reference.
''' </summary>
Public Class FechamentoDiarioDALSqlServer
    Implements IFechamentoDiarioDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match whichever filters are set. The same four
    ''' values go to the SQL builder and to the parameter checks below, so every placeholder in the
    ''' text has a bound value. A zero code or a default date adds no parameter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional DtFechamentoCaixa As Date = Nothing, Optional DtFechamentoFiscal As Date = Nothing, Optional DtFechamentoGerencial As Date = Nothing) As Common.DbDataReader Implements IFechamentoDiarioDAL._consultar
        Dim sql As String = FechamentoDiarioDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtFechamentoCaixa, DtFechamentoFiscal, DtFechamentoGerencial)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' Zero means "no filter" here. For example, CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria
        ' parameter, while 15 binds 15.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' In VB, comparing a Date with Nothing compares it with Date.MinValue, so a date the
        ' caller left at its default is skipped.
        If DtFechamentoCaixa <> Nothing Then
            With cmd
                .Parameters.Add("@DtFechamentoCaixa", SqlDbType.DateTime)
                .Parameters("@DtFechamentoCaixa").Value = DtFechamentoCaixa
            End With
        End If

        If DtFechamentoFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@DtFechamentoFiscal", SqlDbType.DateTime)
                .Parameters("@DtFechamentoFiscal").Value = DtFechamentoFiscal
            End With
        End If

        If DtFechamentoGerencial <> Nothing Then
            With cmd
                .Parameters.Add("@DtFechamentoGerencial", SqlDbType.DateTime)
                .Parameters("@DtFechamentoGerencial").Value = DtFechamentoGerencial
            End With
        End If

        Try
            ' ExecuteReader needs BDados.Conexao to be open already. The reader holds that
            ' connection until the caller closes it, and SqlClient allows only one open reader per
            ' connection unless MARS is on.
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The original SqlException stays as the inner exception. The new message is built by
            ' merging the command's SQL and parameters with the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up rows for a single code through _obterSQLSelect. The zero rule from _consultar
    ''' applies here too, so a code of 0 adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) As Common.DbDataReader Implements IFechamentoDiarioDAL._obter
        Dim sql As String = FechamentoDiarioDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the business object. The command comes from
    ''' _consultarComandoIncluir, so the parameter names match the INSERT text, and this method only
    ''' assigns their values.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoDiarioBO As FechamentoDiarioBO) Implements IFechamentoDiarioDAL._incluir
        Dim cmd As Common.DbCommand

        cmd = _consultarComandoIncluir(BDados.Conexao)

        With FechamentoDiarioBO

            ' A field equal to its type's default (0 for a number, Date.MinValue for a date) is
            ' stored as DBNull instead of that default. For example, CdPessoaUsuaria = 0 writes
            ' NULL, and 7 writes 7.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdUsuarioUltimaEdicao <> Nothing Then
                cmd.Parameters("@Cd_UsuarioUltimaEdicao").Value = .CdUsuarioUltimaEdicao
            Else
                cmd.Parameters("@Cd_UsuarioUltimaEdicao").Value = Convert.DBNull
            End If

            ' The three closing dates are set on their own, so a record can hold any mix of set
            ' and NULL dates.
            If .DtFechamentoCaixa <> Nothing Then
                cmd.Parameters("@Dt_FechamentoCaixa").Value = .DtFechamentoCaixa
            Else
                cmd.Parameters("@Dt_FechamentoCaixa").Value = Convert.DBNull
            End If

            If .DtFechamentoFiscal <> Nothing Then
                cmd.Parameters("@Dt_FechamentoFiscal").Value = .DtFechamentoFiscal
            Else
                cmd.Parameters("@Dt_FechamentoFiscal").Value = Convert.DBNull
            End If

            If .DtFechamentoGerencial <> Nothing Then
                cmd.Parameters("@Dt_FechamentoGerencial").Value = .DtFechamentoGerencial
            Else
                cmd.Parameters("@Dt_FechamentoGerencial").Value = Convert.DBNull
            End If

            If .DtUltimaEdicao <> Nothing Then
                cmd.Parameters("@Dt_UltimaEdicao").Value = .DtUltimaEdicao
            Else
                cmd.Parameters("@Dt_UltimaEdicao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The count of affected rows that ExecuteNonQuery returns is not used here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works like _incluir but runs the UPDATE text from _consultarComandoAtualizar, with the same
    ''' DBNull rule for default values. A change to how one field is bound needs the same change in
    ''' _incluir.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoDiarioBO As FechamentoDiarioBO) Implements IFechamentoDiarioDAL._alterar
        Dim cmd As Common.DbCommand

        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With FechamentoDiarioBO

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdUsuarioUltimaEdicao <> Nothing Then
                cmd.Parameters("@Cd_UsuarioUltimaEdicao").Value = .CdUsuarioUltimaEdicao
            Else
                cmd.Parameters("@Cd_UsuarioUltimaEdicao").Value = Convert.DBNull
            End If

            If .DtFechamentoCaixa <> Nothing Then
                cmd.Parameters("@Dt_FechamentoCaixa").Value = .DtFechamentoCaixa
            Else
                cmd.Parameters("@Dt_FechamentoCaixa").Value = Convert.DBNull
            End If

            If .DtFechamentoFiscal <> Nothing Then
                cmd.Parameters("@Dt_FechamentoFiscal").Value = .DtFechamentoFiscal
            Else
                cmd.Parameters("@Dt_FechamentoFiscal").Value = Convert.DBNull
            End If

            If .DtFechamentoGerencial <> Nothing Then
                cmd.Parameters("@Dt_FechamentoGerencial").Value = .DtFechamentoGerencial
            Else
                cmd.Parameters("@Dt_FechamentoGerencial").Value = Convert.DBNull
            End If

            If .DtUltimaEdicao <> Nothing Then
                cmd.Parameters("@Dt_UltimaEdicao").Value = .DtUltimaEdicao
            Else
                cmd.Parameters("@Dt_UltimaEdicao").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) Implements IFechamentoDiarioDAL._excluir
        Dim cmd As Common.DbCommand

        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria)

        ' Unlike the lookups, there is no zero check here, so a code of 0 is bound as 0 rather
        ' than left out.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any row matches the code, using the same zero rule as _obter for the
    ''' parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IFechamentoDiarioDAL._existe
        Dim sql As String = FechamentoDiarioDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing. VB string comparison treats Nothing as
            ' equal to String.Empty, so the result is False. A first-column value with non-empty
            ' text gives True.
            Dim iRetorno As String = cmd.ExecuteScalar()
            If iRetorno <> String.Empty Then Return True Else Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and returns the first column of the first row from the identifier query,
    ''' converted to Integer. If there is no row, Nothing converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFechamentoDiarioDAL._consultarIdentificador
        Dim sql As String = FechamentoDiarioDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the checksum query for the code, with the same zero rule for the
    ''' parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32) As Integer Implements IFechamentoDiarioDAL._obterNoCheckSum
        Dim sql As String = FechamentoDiarioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        Try
            ' The query runs once for the DBNull test and again for the value returned. A NULL
            ' result returns Nothing, which becomes 0 as an Integer.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return Nothing
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the code every time, even 0, and converts the scalar to Date. With no row, Nothing
    ''' becomes Date.MinValue. A DBNull scalar cannot convert to Date and raises
    ''' InvalidCastException, which the last Catch rethrows.
    ''' </summary>
    Private Function _obterDataDoUltimoFechamentoGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Date Implements IFechamentoDiarioDAL._obterDataDoUltimoFechamentoGerencial
        Dim sql As String = FechamentoDiarioDALSQL._obterDataDoUltimoFechamentoGerencialSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same contract as _obterDataDoUltimoFechamentoGerencial, including the Date.MinValue result
    ''' when no row comes back; only the SQL differs.
    ''' </summary>
    Private Function _obterDataDoUltimoFechamentoFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Date Implements IFechamentoDiarioDAL._obterDataDoUltimoFechamentoFiscal
        Dim sql As String = FechamentoDiarioDALSQL._obterDataDoUltimoFechamentoFiscalSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same contract as the other two last-closing-date lookups, running the caixa query.
    ''' </summary>
    Private Function _obterDataDoUltimoFechamentoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32) As Date Implements IFechamentoDiarioDAL._obterDataDoUltimoFechamentoCaixa
        Dim sql As String = FechamentoDiarioDALSQL._obterDataDoUltimoFechamentoCaixaSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _movimentoDiarioValidar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, DtInicial As Date, DtFinal As Date, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean) Implements IFechamentoDiarioDAL._movimentoDiarioValidar
        Dim cmd As New SqlClient.SqlCommand("MovimentoDiario_Validar", BDados.Conexao)

        cmd.CommandType = System.Data.CommandType.StoredProcedure
        ' CommandTimeout is in seconds, so this allows 20000 seconds before SqlClient gives up on
        ' the call.
        cmd.CommandTimeout = 20000

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        ' SqlDbType.Date sends only the date part, so any time on DtInicial or DtFinal is dropped.
        cmd.Parameters.Add("@Dt_Inicial", SqlDbType.Date).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Dt_Inicial").Value = DtInicial

        cmd.Parameters.Add("@Dt_Final", SqlDbType.Date).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Dt_Final").Value = DtFinal

        cmd.Parameters.Add("@Ic_RealizarFechamentoFiscal", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoFiscal").Value = IcRealizarFechamentoFiscal

        cmd.Parameters.Add("@Ic_RealizarFechamentoGerencial", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoGerencial").Value = IcRealizarFechamentoGerencial

        cmd.Parameters.Add("@Ic_RealizarFechamentoCaixa", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoCaixa").Value = IcRealizarFechamentoCaixa

        '@No_Retorno
        cmd.Parameters.Add("@No_Retorno", System.Data.SqlDbType.Int).Direction = System.Data.ParameterDirection.Output

        '@Ds_Erro
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = System.Data.ParameterDirection.Output

        Try
            ' ExecuteScalar is used only to run the procedure. Its result is ignored, and the
            ' output parameters can be read once it returns.
            cmd.ExecuteScalar()

            ' A positive code is treated as failure. For example, @No_Retorno = 2 throws a plain
            ' Exception carrying the @Ds_Erro text, while 0 returns normally. That Exception is
            ' not a SqlException, so it passes through the last Catch unchanged in type.
            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New System.Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Same parameters, timeout and output-code rule as _movimentoDiarioValidar, but it runs
    ''' MovimentoDiario_Corrigir.
    ''' </summary>
    Private Sub _movimentoDiarioCorrigir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, DtInicial As Date, DtFinal As Date, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean) Implements IFechamentoDiarioDAL._movimentoDiarioCorrigir
        Dim cmd As New SqlClient.SqlCommand("MovimentoDiario_Corrigir", BDados.Conexao)

        cmd.CommandType = System.Data.CommandType.StoredProcedure
        cmd.CommandTimeout = 20000

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        cmd.Parameters.Add("@Dt_Inicial", SqlDbType.Date).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Dt_Inicial").Value = DtInicial

        cmd.Parameters.Add("@Dt_Final", SqlDbType.Date).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Dt_Final").Value = DtFinal

        cmd.Parameters.Add("@Ic_RealizarFechamentoFiscal", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoFiscal").Value = IcRealizarFechamentoFiscal

        cmd.Parameters.Add("@Ic_RealizarFechamentoGerencial", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoGerencial").Value = IcRealizarFechamentoGerencial

        cmd.Parameters.Add("@Ic_RealizarFechamentoCaixa", SqlDbType.Bit).Direction = System.Data.ParameterDirection.Input
        cmd.Parameters("@Ic_RealizarFechamentoCaixa").Value = IcRealizarFechamentoCaixa

        '@No_Retorno
        cmd.Parameters.Add("@No_Retorno", System.Data.SqlDbType.Int).Direction = System.Data.ParameterDirection.Output

        '@Ds_Erro
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = System.Data.ParameterDirection.Output

        Try
            cmd.ExecuteScalar()

            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New System.Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#Region "Métodos auxiliares"

    ''' <summary>
    ''' Declares the six column parameters for the INSERT text, each mapped to its source column,
    ''' and leaves their values unset. The names here must match both the placeholders in
    ''' _consultarSQLInsert and the names used in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = FechamentoDiarioDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, conexao)

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_UsuarioUltimaEdicao", SqlDbType.Int, 10, "Cd_UsuarioUltimaEdicao")
            .Parameters.Add("@Dt_FechamentoCaixa", SqlDbType.DateTime, 10, "Dt_FechamentoCaixa")
            .Parameters.Add("@Dt_FechamentoFiscal", SqlDbType.DateTime, 10, "Dt_FechamentoFiscal")
            .Parameters.Add("@Dt_FechamentoGerencial", SqlDbType.DateTime, 10, "Dt_FechamentoGerencial")
            .Parameters.Add("@Dt_UltimaEdicao", SqlDbType.DateTime, 10, "Dt_UltimaEdicao")
        End With

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same six parameters as _consultarComandoIncluir, for the UPDATE text used by
    ''' _alterar. Renaming a parameter means changing this helper, _alterar and the SQL builder
    ''' together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = FechamentoDiarioDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, conexao)

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_UsuarioUltimaEdicao", SqlDbType.Int, 10, "Cd_UsuarioUltimaEdicao")
            .Parameters.Add("@Dt_FechamentoCaixa", SqlDbType.DateTime, 10, "Dt_FechamentoCaixa")
            .Parameters.Add("@Dt_FechamentoFiscal", SqlDbType.DateTime, 10, "Dt_FechamentoFiscal")
            .Parameters.Add("@Dt_FechamentoGerencial", SqlDbType.DateTime, 10, "Dt_FechamentoGerencial")
            .Parameters.Add("@Dt_UltimaEdicao", SqlDbType.DateTime, 10, "Dt_UltimaEdicao")
        End With

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32) As Common.DbCommand
        Dim sql As String = FechamentoDiarioDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

#End Region

End Class
