' Reads and writes SQL Server rows of card-sale statement parameters, keyed by user person code,
' card administrator name and brand name, with a brand code, a start-of-use date and a
' synchronized flag. The lookup methods (_consultar, _obter, _existe, _obterNoCheckSum) take their
' SQL text from ParametroExtratoEletronicoVendaCartaoEDIDALSQL and attach only the filter
' parameters whose values are filled in. The write methods (_incluir, _alterar, _excluir) get a
' pre-parameterized command from a private builder, fill its values and run it. Every command runs
' on the connection held by the caller's BancoDeDados. A SqlException from any command is rethrown
' as ExecuteSqlException, with a message built from the failing command and the error.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' Implements the interface's data-access contract with System.Data.SqlClient commands, even though
''' the method signatures use the provider-neutral DbCommand and DbDataReader types.
''' </summary>
Public Class ParametroExtratoEletronicoVendaCartaoEDIDALSqlServer
    Implements IParametroExtratoEletronicoVendaCartaoEDIDAL

#Region "IParametroExtratoEletronicoVendaCartaoEDIDAL"

#Region "DAL"

    ''' <summary>
    ''' Returns an open reader over the rows matching the optional filters; the caller owns the
    ''' reader and must close it before reusing the same connection for another reader.
    ''' </summary>
    Private Shadows Function _consultar(ByRef BDados As BancoDeDados,
                                       Optional ByVal CdPessoaUsuaria As Integer = 0,
                                   Optional ByVal NmAdministradoraCartao As String = "",
                                   Optional ByVal NmBandeira As String = ""
        ) As Data.Common.DbDataReader Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._consultar
        ' The SQL generator receives the same three filter values, and parameters are added below
        ' under the matching conditions; both sides have to agree on which placeholders exist, or
        ' execution fails.
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._consultarSQLSelect(CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, BDados.Conexao)
        ' A person code of 0 means "no filter", so no @CdPessoaUsuaria parameter is attached;
        ' negative codes still filter.
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Names that are empty or only blanks, e.g. "  ", add no parameter, while non-blank names
        ' are sent untrimmed. A Nothing name throws NullReferenceException at Trim before the
        ' query runs.
        If NmAdministradoraCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmAdministradoraCartao", Data.SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If NmBandeira.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        ' The filter parameters here use names without underscores (@CdPessoaUsuaria), unlike the
        ' write commands (@Cd_PessoaUsuaria).
        Try
            Return Comando.ExecuteReader()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            ' Wrapping keeps the original SqlException as the inner exception, so callers can
            ' still inspect its error number.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function

    ''' <summary>
    ''' Built the same way as _consultar but from _obterSQLSelect, and all three keys are required
    ''' arguments, although zero or blank values still drop their filter; the returned reader is
    ''' owned by the caller.
    ''' </summary>
    Private Shadows Function _obter(ByRef BDados As BancoDeDados,
                                   ByRef CdPessoaUsuaria As Integer,
                                   ByRef NmAdministradoraCartao As String,
                                   ByRef NmBandeira As String
        ) As Data.Common.DbDataReader Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._obter
        ' The values are passed ByRef but are only read here, so the caller's variables are left
        ' unchanged.
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._obterSQLSelect(CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NmAdministradoraCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmAdministradoraCartao", Data.SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If NmBandeira.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If


        Try
            Return Comando.ExecuteReader()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row. Each property is converted to a parameter value, and "not set" markers
    ''' become DBNull so the column is stored as NULL.
    ''' </summary>
    Private Shadows Sub _incluir(ByRef BDados As BancoDeDados,
                                ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO
        ) Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._incluir


        ' The builder declares all six parameters, so every one must receive a value below before
        ' ExecuteNonQuery.
        Dim Comando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ParametroExtratoEletronicoVendaCartaoEDIBO
            ' Only a value that is DBNull is mapped to NULL; any other value, including 0 or
            ' False, is sent as it is.
            If Not IsDBNull(.CdBandeiraCartao) Then
                Comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                Comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            ' A person code of 0 is treated as absent and stored as NULL.
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' New Date is 01/01/0001 00:00:00, the default of an unset Date, so an unassigned
            ' start date becomes NULL rather than a year-1 timestamp that SQL DateTime cannot
            ' hold.
            If .DtInicioUtilizacao <> New Date Then
                Comando.Parameters("@Dt_InicioUtilizacao").Value = .DtInicioUtilizacao
            Else
                Comando.Parameters("@Dt_InicioUtilizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' In Visual Basic, Nothing compares equal to String.Empty, so both an empty and a
            ' Nothing name are stored as NULL; a name of " " is not empty and is sent as a blank
            ' string.
            If .NmAdministradoraCartao <> String.Empty Then
                Comando.Parameters("@Nm_AdministradoraCartao").Value = .NmAdministradoraCartao
            Else
                Comando.Parameters("@Nm_AdministradoraCartao").Value = Convert.DBNull
            End If
            If .NmBandeira <> String.Empty Then
                Comando.Parameters("@Nm_Bandeira").Value = .NmBandeira
            Else
                Comando.Parameters("@Nm_Bandeira").Value = Convert.DBNull
            End If

        End With

        ' ExecuteNonQuery's affected-row count is ignored, so the insert reports no failure unless
        ' the server raises an error.
        Try
            Comando.ExecuteNonQuery()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row using the update command; the value mapping is the same as in _incluir, so 0,
    ''' an unset date and empty names are written as NULL.
    ''' </summary>
    Private Shadows Sub _alterar(ByRef BDados As BancoDeDados,
                                ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO
        ) Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._alterar
        ' Which columns the UPDATE matches on is decided by the SQL text from _consultarSQLUpdate;
        ' all six parameters are filled the same way for both key and data columns.
        Dim Comando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroExtratoEletronicoVendaCartaoEDIBO
            If Not IsDBNull(.CdBandeiraCartao) Then
                Comando.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                Comando.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtInicioUtilizacao <> New Date Then
                Comando.Parameters("@Dt_InicioUtilizacao").Value = .DtInicioUtilizacao
            Else
                Comando.Parameters("@Dt_InicioUtilizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmAdministradoraCartao <> String.Empty Then
                Comando.Parameters("@Nm_AdministradoraCartao").Value = .NmAdministradoraCartao
            Else
                Comando.Parameters("@Nm_AdministradoraCartao").Value = Convert.DBNull
            End If
            If .NmBandeira <> String.Empty Then
                Comando.Parameters("@Nm_Bandeira").Value = .NmBandeira
            Else
                Comando.Parameters("@Nm_Bandeira").Value = Convert.DBNull
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three key values. Unlike the insert and update, no value is turned into
    ''' DBNull: 0 and "" are sent as real values.
    ''' </summary>
    Private Shadows Sub _excluir(ByRef BDados As BancoDeDados,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef NmAdministradoraCartao As String,
                                ByRef NmBandeira As String
        ) Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._excluir
        ' The builder declares the three key parameters; their values are assigned right after.
        Dim Comando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        ' A Nothing value passed for a name leaves that parameter without a value, and SqlClient
        ' then raises an error at execution.
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Nm_AdministradoraCartao").Value = NmAdministradoraCartao
        Comando.Parameters("@Nm_Bandeira").Value = NmBandeira

        Try
            Comando.ExecuteNonQuery()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists, reading the first column of the first row from
    ''' _existeSQLSelect and applying the same optional-filter rules as _consultar.
    ''' </summary>
    Private Shadows Function _existe(ByRef BDados As BancoDeDados,
                                    ByRef CdPessoaUsuaria As Integer,
                                    ByRef NmAdministradoraCartao As String,
                                    ByRef NmBandeira As String
        ) As Boolean Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._existe
        ' With all three filters empty, no parameters are attached and the result depends only on
        ' the unfiltered SQL text.
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._existeSQLSelect(CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NmAdministradoraCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmAdministradoraCartao", Data.SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If NmBandeira.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If


        Try
            ' ExecuteScalar returns Nothing when there are no rows; the implicit conversion to
            ' String keeps Nothing, and a number such as 1 becomes "1".
            Dim Existe As String = Comando.ExecuteScalar()
            ' Nothing compares equal to "", so no rows gives False, while any non-empty first
            ' value, e.g. "1", gives True.
            If Existe <> "" Then
                Return True
            Else
                Return False
            End If
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer value from a parameterless query built by
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Shadows Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._consultarIdentificador
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, BDados.Conexao)
        Try
            ' The scalar Object is implicitly converted to Integer. A Nothing result (no rows)
            ' becomes 0, and a value that cannot be converted throws.
            Return Comando.ExecuteScalar()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer result for the keyed query from _obterNoCheckSumSQLSelect, using the same
    ''' optional-filter rules, with NULL mapped to 0.
    ''' </summary>
    Private Shadows Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As Integer Implements IParametroExtratoEletronicoVendaCartaoEDIDAL._obterNoCheckSum
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NmAdministradoraCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmAdministradoraCartao", Data.SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If NmBandeira.Trim <> "" Then
            With Comando
                .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try
            ' This first execution only checks for DBNull. A NULL result, for example an aggregate
            ' over no rows, returns 0 here.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            End If
            ' The query is executed a second time to get the value returned. If it yields no rows,
            ' Nothing converts to 0; otherwise the first column is converted to Integer.
            Return Comando.ExecuteScalar()
        Catch ExcecaoSql As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ExcecaoSql), ExcecaoSql)
        Catch Excecao As Exception
            Throw Excecao
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Builds the INSERT command with its six typed parameters and no values, leaving _incluir to
    ''' fill every value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._consultarSQLInsert
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, conexao)
        With Comando
            ' The fourth argument is the source column name, used only when the command is run
            ' through a DataAdapter; here values are assigned directly, so only the parameter
            ' names matter.
            .Parameters.Add("@Cd_BandeiraCartao", Data.SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_InicioUtilizacao", Data.SqlDbType.DateTime, 10, "Dt_InicioUtilizacao")
            ' The parameter names must match the placeholders in _consultarSQLInsert exactly,
            ' including underscores, or execution fails with a missing-parameter error.
            .Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_AdministradoraCartao", Data.SqlDbType.VarChar, 50, "Nm_AdministradoraCartao")
            .Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar, 50, "Nm_Bandeira")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same six parameters as the insert, so _alterar can fill
    ''' them with identical logic.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._consultarSQLUpdate
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, conexao)
        With Comando
            .Parameters.Add("@Cd_BandeiraCartao", Data.SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_InicioUtilizacao", Data.SqlDbType.DateTime, 10, "Dt_InicioUtilizacao")
            .Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_AdministradoraCartao", Data.SqlDbType.VarChar, 50, "Nm_AdministradoraCartao")
            .Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar, 50, "Nm_Bandeira")
        End With
        Return Comando
    End Function

    ''' <summary>
    ''' Builds the DELETE command with the three key parameters and no values, for _excluir to fill.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef NmAdministradoraCartao As String,
                                              ByRef NmBandeira As String
                                              ) As Data.Common.DbCommand
        ' The SQL text is fixed, so all three key placeholders are always present and always need
        ' values.
        Dim Sql As String = ParametroExtratoEletronicoVendaCartaoEDIDALSQL._consultarSQLDelete
        Dim Comando As New Data.SqlClient.SqlCommand(Sql, conexao)
        With Comando
            .Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Nm_AdministradoraCartao", Data.SqlDbType.VarChar, 50, "Nm_AdministradoraCartao")
            .Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar, 50, "Nm_Bandeira")
        End With
        Return Comando
    End Function

#End Region

End Class
