' Reads and writes report records in SQL Server for the IRelatorioDAL contract, with every SQL
' text coming from RelatorioDALSQL and every command built on the already opened connection held
' by BancoDeDados. Query methods take the SQL for the filters given and then add only the
' parameters whose filter value is not its "unset" sentinel, so the SQL text and the parameter
' list have to agree. Insert, update, delete and checksum writes instead use command builders in
' the Comandos region that declare every parameter up front, and the public methods only fill in
' values. Every execution wraps SqlException in ExecuteSqlException, whose message
' MergeSqlEParametro builds from the command and the original error, and rethrows any other
' exception. Checksum methods come in pairs: one writes a checksum for a single record or for the
' whole table, and one reads back a count that means "valid" only when it is zero.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class RelatorioDALSqlServer
    Implements IRelatorioDAL

#Region "Consultar"

#Region "Consultar(BDados,...)"

    ''' <summary>
    ''' Runs the filtered report query and hands back an open reader, which the caller must read and
    ''' close. Each optional argument has a sentinel meaning "no filter": 0 for codes, an empty or
    ''' blank string for text, -1 for IcAtivo, and False for the two system flags. The same
    ''' arguments go to the SQL builder first, and the sentinel tests below decide which named
    ''' parameters exist. If the SQL named a parameter that was not added, execution would fail with
    ''' an SqlException. CdUsuario goes only to the SQL builder and never gets a parameter here.
    ''' </summary>
    Private Function _consultar( _
        ByRef BDados As BancoDeDados, _
        Optional ByVal CdPessoaUsuaria As Integer = 0, _
        Optional ByVal CdRelatorio As Integer = 0, _
        Optional ByVal CdUsuario As Integer = 0, _
        Optional ByVal DsAgrupamento As String = "", _
        Optional ByVal DsAplicacao As String = "", _
        Optional ByVal DsRelatorio As String = "", _
        Optional ByVal IcAtivo As Integer = -1, _
        Optional ByVal NmArquivoRelatorio As String = "", _
        Optional ByVal DsLocalRelatorio As String = "", _
        Optional ByVal IcUtilizadoSistema01 As Boolean = False, _
        Optional ByVal IcUtilizadoSistema05 As Boolean = False) As System.Data.Common.DbDataReader Implements IRelatorioDAL._consultar

        Dim sql As String = RelatorioDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdRelatorio, CdUsuario, DsAgrupamento, DsAplicacao, DsRelatorio, IcAtivo, NmArquivoRelatorio, DsLocalRelatorio, IcUtilizadoSistema01, IcUtilizadoSistema05)

        ' The command is bound to the caller's connection, so the connection must be open before
        ' ExecuteReader runs.
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRelatorio <> 0 Then
            With cmd
                .Parameters.Add("@CdRelatorio", SqlDbType.Int)
                .Parameters("@CdRelatorio").Value = CdRelatorio
            End With
        End If
        ' Trim is used only in this test. A value of "   " adds no parameter, while a value such
        ' as " x " is sent untrimmed.
        If DsAgrupamento.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsAgrupamento", SqlDbType.VarChar)
                .Parameters("@DsAgrupamento").Value = DsAgrupamento
            End With
        End If
        If DsAplicacao.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsAplicacao", SqlDbType.VarChar)
                .Parameters("@DsAplicacao").Value = DsAplicacao
            End With
        End If
        If DsRelatorio.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsRelatorio", SqlDbType.VarChar)
                .Parameters("@DsRelatorio").Value = DsRelatorio
            End With
        End If
        ' IcAtivo is an Integer so that -1 can mean "any". 0 and 1 are sent as a Bit filter, for
        ' example IcAtivo = 1 selects only active rows.
        If IcAtivo <> -1 Then
            With cmd
                .Parameters.Add("@IcAtivo", SqlDbType.Bit)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        If NmArquivoRelatorio.Trim() <> "" Then
            With cmd
                .Parameters.Add("@NmArquivoRelatorio", SqlDbType.VarChar)
                .Parameters("@NmArquivoRelatorio").Value = NmArquivoRelatorio
            End With
        End If
        If DsLocalRelatorio.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsLocalRelatorio", SqlDbType.VarChar)
                .Parameters("@DsLocalRelatorio").Value = DsLocalRelatorio
            End With
        End If
        ' A False flag can't be told apart from "no filter", so these two flags can only narrow
        ' the search to rows where they are set.
        If IcUtilizadoSistema01 Then
            With cmd
                .Parameters.Add("@IcUtilizadoSistema01", SqlDbType.Bit)
                .Parameters("@IcUtilizadoSistema01").Value = IcUtilizadoSistema01
            End With
        End If
        If IcUtilizadoSistema05 Then
            With cmd
                .Parameters.Add("@IcUtilizadoSistema05", SqlDbType.Bit)
                .Parameters("@IcUtilizadoSistema05").Value = IcUtilizadoSistema05
            End With
        End If
        Try
            ' The reader stays attached to the connection. A second reader on the same connection
            ' while this one is open fails unless the connection allows multiple active result
            ' sets.
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' Keeps the SqlException as the inner exception and adds the command details through
            ' MergeSqlEParametro.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches a single report by its two key codes and returns an open reader for the caller to
    ''' consume and close. A key of 0 adds no parameter, on the same sentinel rule as _consultar.
    ''' </summary>
    Private Function _obter( _
        ByRef BDados As BancoDeDados, _
        ByRef CdPessoaUsuaria As Integer, _
        ByRef CdRelatorio As Integer) As System.Data.Common.DbDataReader Implements IRelatorioDAL._obter


        Dim sql As String = RelatorioDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRelatorio)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRelatorio <> 0 Then
            With cmd
                .Parameters.Add("@CdRelatorio", SqlDbType.Int)
                .Parameters("@CdRelatorio").Value = CdRelatorio
            End With
        End If
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region    'Consultar(BDados,...)


#End Region    'Consultar


#Region "Incluir"

    ''' <summary>
    ''' Inserts one report from the business object. The insert command arrives with all seventeen
    ''' parameters declared, and each must get a value before execution, or the provider raises an
    ''' error for a parameter with no value. A code of 0 and a Nothing string are written as NULL.
    ''' The remaining fields are tested with IsDBNull, so they are sent as they are unless they
    ''' already hold DBNull.Value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO) Implements IRelatorioDAL._incluir

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With RelatorioBO
            ' Zero is the "no value" marker for integer codes. For example, CdFiltroRelatorio = 0
            ' stores NULL in Cd_FiltroRelatorio, and 7 stores 7.
            If .CdFiltroRelatorio <> 0 Then
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            Else
                cmd.Parameters("@Cd_FiltroRelatorio").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdRelatorio <> 0 Then
                cmd.Parameters("@Cd_Relatorio").Value = .CdRelatorio
            Else
                cmd.Parameters("@Cd_Relatorio").Value = Convert.DBNull
            End If
            ' Reference checks (IsNot Nothing) are used for these strings, so an empty string ""
            ' is stored as an empty value, not NULL.
            If .DsAgrupamento IsNot Nothing Then
                cmd.Parameters("@Ds_Agrupamento").Value = .DsAgrupamento
            Else
                cmd.Parameters("@Ds_Agrupamento").Value = Convert.DBNull
            End If
            If .DsAplicacao IsNot Nothing Then
                cmd.Parameters("@Ds_Aplicacao").Value = .DsAplicacao
            Else
                cmd.Parameters("@Ds_Aplicacao").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull.Value, so an ordinary False or 0 in these fields is
            ' sent as that value.
            If Not IsDBNull(.IcAtivo) Then
                cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmArquivoRelatorio IsNot Nothing Then
                cmd.Parameters("@Nm_ArquivoRelatorio").Value = .NmArquivoRelatorio
            Else
                cmd.Parameters("@Nm_ArquivoRelatorio").Value = Convert.DBNull
            End If
            If .DsLocalRelatorio IsNot Nothing Then
                cmd.Parameters("@Ds_LocalRelatorio").Value = .DsLocalRelatorio
            Else
                cmd.Parameters("@Ds_LocalRelatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoExecutarAntesChamadaRelatorio) Then
                cmd.Parameters("@No_ExecutarAntesChamadaRelatorio").Value = .NoExecutarAntesChamadaRelatorio
            Else
                cmd.Parameters("@No_ExecutarAntesChamadaRelatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAlertarSobreFechamentoDiarioAtrasado) Then
                cmd.Parameters("@Ic_AlertarSobreFechamentoDiarioAtrasado").Value = .IcAlertarSobreFechamentoDiarioAtrasado
            Else
                cmd.Parameters("@Ic_AlertarSobreFechamentoDiarioAtrasado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCamposFiltrosDesabilitar) Then
                cmd.Parameters("@Ds_CamposFiltrosDesabilitar").Value = .DsCamposFiltrosDesabilitar
            Else
                cmd.Parameters("@Ds_CamposFiltrosDesabilitar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizadoSistema01) Then
                cmd.Parameters("@Ic_UtilizadoSistema01").Value = .IcUtilizadoSistema01
            Else
                cmd.Parameters("@Ic_UtilizadoSistema01").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizadoSistema05) Then
                cmd.Parameters("@Ic_UtilizadoSistema05").Value = .IcUtilizadoSistema05
            Else
                cmd.Parameters("@Ic_UtilizadoSistema05").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirSincronizacao) Then
                cmd.Parameters("@Ic_ExigirSincronizacao").Value = .IcExigirSincronizacao
            Else
                cmd.Parameters("@Ic_ExigirSincronizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCamposFiltrosObrigatorio) Then
                cmd.Parameters("@Ds_CamposFiltrosObrigatorio").Value = .DsCamposFiltrosObrigatorio
            Else
                cmd.Parameters("@Ds_CamposFiltrosObrigatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCampoFiltroNaoAtribuirParametro) Then
                cmd.Parameters("@Ds_CampoFiltroNaoAtribuirParametro").Value = .DsCampoFiltroNaoAtribuirParametro
            Else
                cmd.Parameters("@Ds_CampoFiltroNaoAtribuirParametro").Value = Convert.DBNull
            End If
        End With

        Try
            ' ExecuteNonQuery's affected-row count is ignored, so an insert that affects no row
            ' raises no error here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region    'Incluir


#Region "Alterar"

    ''' <summary>
    ''' Updates one report, with the same value mapping as _incluir but using the update command.
    ''' Zero codes become NULL exactly as on insert, including the key codes CdPessoaUsuaria and
    ''' CdRelatorio that are sent with the command. The parameter set and names must match
    ''' _consultarComandoAtualizar, because each assignment below looks a parameter up by name and
    ''' fails if it is missing.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO) Implements IRelatorioDAL._alterar

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With RelatorioBO
            If .CdFiltroRelatorio <> 0 Then
                cmd.Parameters("@Cd_FiltroRelatorio").Value = .CdFiltroRelatorio
            Else
                cmd.Parameters("@Cd_FiltroRelatorio").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdRelatorio <> 0 Then
                cmd.Parameters("@Cd_Relatorio").Value = .CdRelatorio
            Else
                cmd.Parameters("@Cd_Relatorio").Value = Convert.DBNull
            End If
            If .DsAgrupamento IsNot Nothing Then
                cmd.Parameters("@Ds_Agrupamento").Value = .DsAgrupamento
            Else
                cmd.Parameters("@Ds_Agrupamento").Value = Convert.DBNull
            End If
            If .DsAplicacao IsNot Nothing Then
                cmd.Parameters("@Ds_Aplicacao").Value = .DsAplicacao
            Else
                cmd.Parameters("@Ds_Aplicacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAtivo) Then
                cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmArquivoRelatorio IsNot Nothing Then
                cmd.Parameters("@Nm_ArquivoRelatorio").Value = .NmArquivoRelatorio
            Else
                cmd.Parameters("@Nm_ArquivoRelatorio").Value = Convert.DBNull
            End If
            If .DsLocalRelatorio IsNot Nothing Then
                cmd.Parameters("@Ds_LocalRelatorio").Value = .DsLocalRelatorio
            Else
                cmd.Parameters("@Ds_LocalRelatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoExecutarAntesChamadaRelatorio) Then
                cmd.Parameters("@No_ExecutarAntesChamadaRelatorio").Value = .NoExecutarAntesChamadaRelatorio
            Else
                cmd.Parameters("@No_ExecutarAntesChamadaRelatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAlertarSobreFechamentoDiarioAtrasado) Then
                cmd.Parameters("@Ic_AlertarSobreFechamentoDiarioAtrasado").Value = .IcAlertarSobreFechamentoDiarioAtrasado
            Else
                cmd.Parameters("@Ic_AlertarSobreFechamentoDiarioAtrasado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCamposFiltrosDesabilitar) Then
                cmd.Parameters("@Ds_CamposFiltrosDesabilitar").Value = .DsCamposFiltrosDesabilitar
            Else
                cmd.Parameters("@Ds_CamposFiltrosDesabilitar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizadoSistema01) Then
                cmd.Parameters("@Ic_UtilizadoSistema01").Value = .IcUtilizadoSistema01
            Else
                cmd.Parameters("@Ic_UtilizadoSistema01").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcUtilizadoSistema05) Then
                cmd.Parameters("@Ic_UtilizadoSistema05").Value = .IcUtilizadoSistema05
            Else
                cmd.Parameters("@Ic_UtilizadoSistema05").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirSincronizacao) Then
                cmd.Parameters("@Ic_ExigirSincronizacao").Value = .IcExigirSincronizacao
            Else
                cmd.Parameters("@Ic_ExigirSincronizacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCamposFiltrosObrigatorio) Then
                cmd.Parameters("@Ds_CamposFiltrosObrigatorio").Value = .DsCamposFiltrosObrigatorio
            Else
                cmd.Parameters("@Ds_CamposFiltrosObrigatorio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.DsCampoFiltroNaoAtribuirParametro) Then
                cmd.Parameters("@Ds_CampoFiltroNaoAtribuirParametro").Value = .DsCampoFiltroNaoAtribuirParametro
            Else
                cmd.Parameters("@Ds_CampoFiltroNaoAtribuirParametro").Value = Convert.DBNull
            End If
        End With

        Try
            ' The number of rows updated is not checked, so updating a key that does not exist
            ' completes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region    'Alterar


#Region "Excluir"

    ''' <summary>
    ''' Deletes a report by its two key codes. Unlike _incluir and _alterar, the values are assigned
    ''' directly, so a code of 0 is sent as 0, not as NULL.
    ''' </summary>
    Private Sub _excluir( _
        ByRef BDados As BancoDeDados, _
        ByRef CdPessoaUsuaria As Integer, _
        ByRef CdRelatorio As Integer) Implements IRelatorioDAL._excluir

        ' The builder receives the keys but only declares the parameters. The two lines after it
        ' supply the values.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdRelatorio)
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_Relatorio").Value = CdRelatorio

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region    'Excluir


#Region "Existe"

    ''' <summary>
    ''' Reports whether the query for the given keys returns a non-empty first value, adding
    ''' parameters on the same non-zero rule as the queries.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As Boolean Implements IRelatorioDAL._existe

        Dim sql As String = RelatorioDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRelatorio)

        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRelatorio <> 0 Then
            With cmd
                .Parameters.Add("@CdRelatorio", SqlDbType.Int)
                .Parameters("@CdRelatorio").Value = CdRelatorio
            End With
        End If

        Dim resultado As String
        Try
            ' ExecuteScalar gives the first column of the first row, or Nothing when there are no
            ' rows, and the result is converted to String. In Visual Basic, a Nothing string
            ' compares equal to String.Empty. So no rows gives False, a value of 5 becomes "5" and
            ' gives True, and an empty string value gives False.
            resultado = cmd.ExecuteScalar()
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region    'Existe

#Region "ConsultarIdentificador"

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar, converted implicitly to
    ''' Integer. When there are no rows, Nothing converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRelatorioDAL._consultarIdentificador
        Dim sql As String = RelatorioDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region    'ConsultarIdentificador

    ''' <summary>
    ''' Reads the stored checksum number for one report, returning 0 when the column is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As Integer Implements IRelatorioDAL._obterNoCheckSum
        Dim sql As String = RelatorioDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRelatorio)

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdRelatorio <> 0 Then
            With cmd
                .Parameters.Add("@CdRelatorio", SqlDbType.Int)
                .Parameters("@CdRelatorio").Value = CdRelatorio
            End With
        End If
        Try
            ' The scalar query runs once for the NULL test and again for the value returned, so
            ' two round trips are made. The result depends on the row not changing between them.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                ' Nothing (no matching row) converts implicitly to 0 on return, so "no row" and
                ' "NULL checksum" both yield 0.
                Return cmd.ExecuteScalar
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#Region "AtualizarCheckSum"
    ''' <summary>
    ''' Recomputes the checksum of a single report row using the two key codes from the business
    ''' object. A zero code is sent as NULL, so the keys must be set for the statement to reach the
    ''' intended row.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF( _
        ByRef BDados As BancoDeDados, _
        ByRef RelatorioBO As RelatorioBO) Implements IRelatorioDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RelatorioBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdRelatorio <> 0 Then
                cmd.Parameters("@Cd_Relatorio").Value = .CdRelatorio
            Else
                cmd.Parameters("@Cd_Relatorio").Value = Convert.DBNull
            End If


        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes the table-level checksum with a statement that takes no parameters. Only the
    ''' connection from BDados is needed.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRelatorioDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Treats the table as valid only when the validation query's scalar equals 0, as in a count of
    ''' 0 mismatches. Any other number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRelatorioDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = RelatorioDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        Dim ret As Boolean = False
        Try
            ' The Object result is compared late-bound with the integer 0, so a numeric result of
            ' any type is accepted here.
            If cmd.ExecuteScalar() = 0 Then
                ret = True
            End If
            Return ret

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validates the checksum of a single report. The result is True only when the scalar is 0, and
    ''' ret starts as False, so any other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelatorioBO As RelatorioBO) As Boolean Implements IRelatorioDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = RelatorioDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim ret As Boolean
        With RelatorioBO
            ' These parameter names use the underscore form (@Cd_PessoaUsuaria), unlike the
            ' @CdPessoaUsuaria form in the query methods, so the SQL from
            ' _selectValidarCheckSumDeRegistroPAFSQL must use this form. A zero code adds no
            ' parameter.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .CdRelatorio <> 0 Then
                cmd.Parameters.Add("@Cd_Relatorio", SqlDbType.Int)
                cmd.Parameters("@Cd_Relatorio").Value = .CdRelatorio
            End If
        End With
        Try
            If cmd.ExecuteScalar() = 0 Then
                ret = True
            End If
            Return ret

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no values. _incluir must
    ''' assign all seventeen by name before executing. The fourth argument is only the DataTable
    ''' source-column mapping and plays no part when values are set directly. For VarChar
    ''' parameters, a size of 200 limits what is sent, so a longer string reaches the server cut to
    ''' 200 characters. For Int and Bit, the size has no effect.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = RelatorioDALSQL._consultarSQLInsert()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
        cmd.Parameters.Add("@Ds_Agrupamento", SqlDbType.VarChar, 200, "Ds_Agrupamento")
        cmd.Parameters.Add("@Ds_Aplicacao", SqlDbType.VarChar, 200, "Ds_Aplicacao")
        cmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_ArquivoRelatorio", SqlDbType.VarChar, 200, "Nm_ArquivoRelatorio")
        cmd.Parameters.Add("@Ds_LocalRelatorio", SqlDbType.VarChar, 200, "Ds_LocalRelatorio")
        cmd.Parameters.Add("@No_ExecutarAntesChamadaRelatorio", SqlDbType.Int, 10, "No_ExecutarAntesChamadaRelatorio")
        cmd.Parameters.Add("@Ic_AlertarSobreFechamentoDiarioAtrasado", SqlDbType.Bit, 6, "Ic_AlertarSobreFechamentoDiarioAtrasado")
        cmd.Parameters.Add("@Ds_CamposFiltrosDesabilitar", SqlDbType.VarChar, 200, "Ds_CamposFiltrosDesabilitar")
        cmd.Parameters.Add("@Ic_UtilizadoSistema01", SqlDbType.Bit, 6, "Ic_UtilizadoSistema01")
        cmd.Parameters.Add("@Ic_UtilizadoSistema05", SqlDbType.Bit, 6, "Ic_UtilizadoSistema05")
        cmd.Parameters.Add("@Ic_ExigirSincronizacao", SqlDbType.Bit, 6, "Ic_ExigirSincronizacao")
        cmd.Parameters.Add("@Ds_CamposFiltrosObrigatorio", SqlDbType.VarChar, 200, "Ds_CamposFiltrosObrigatorio")
        cmd.Parameters.Add("@Ds_CampoFiltroNaoAtribuirParametro", SqlDbType.VarChar, 200, "Ds_CampoFiltroNaoAtribuirParametro")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same seventeen parameters, with the same names, types and sizes as the insert
    ''' builder, for the update SQL. The two lists must stay in step, because _alterar fills them
    ''' through identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = RelatorioDALSQL._consultarSQLUpdate()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_FiltroRelatorio", SqlDbType.Int, 10, "Cd_FiltroRelatorio")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
        cmd.Parameters.Add("@Ds_Agrupamento", SqlDbType.VarChar, 200, "Ds_Agrupamento")
        cmd.Parameters.Add("@Ds_Aplicacao", SqlDbType.VarChar, 200, "Ds_Aplicacao")
        cmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Nm_ArquivoRelatorio", SqlDbType.VarChar, 200, "Nm_ArquivoRelatorio")
        cmd.Parameters.Add("@Ds_LocalRelatorio", SqlDbType.VarChar, 200, "Ds_LocalRelatorio")
        cmd.Parameters.Add("@No_ExecutarAntesChamadaRelatorio", SqlDbType.Int, 10, "No_ExecutarAntesChamadaRelatorio")
        cmd.Parameters.Add("@Ic_AlertarSobreFechamentoDiarioAtrasado", SqlDbType.Bit, 6, "Ic_AlertarSobreFechamentoDiarioAtrasado")
        cmd.Parameters.Add("@Ds_CamposFiltrosDesabilitar", SqlDbType.VarChar, 200, "Ds_CamposFiltrosDesabilitar")
        cmd.Parameters.Add("@Ic_UtilizadoSistema01", SqlDbType.Bit, 6, "Ic_UtilizadoSistema01")
        cmd.Parameters.Add("@Ic_UtilizadoSistema05", SqlDbType.Bit, 6, "Ic_UtilizadoSistema05")
        cmd.Parameters.Add("@Ic_ExigirSincronizacao", SqlDbType.Bit, 6, "Ic_ExigirSincronizacao")
        cmd.Parameters.Add("@Ds_CamposFiltrosObrigatorio", SqlDbType.VarChar, 200, "Ds_CamposFiltrosObrigatorio")
        cmd.Parameters.Add("@Ds_CampoFiltroNaoAtribuirParametro", SqlDbType.VarChar, 200, "Ds_CampoFiltroNaoAtribuirParametro")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete SQL. The key arguments are not read
    ''' here, and _excluir assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As System.Data.Common.DbCommand
        Dim sql As String = RelatorioDALSQL._consultarSQLDelete()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the two key parameters for the single-row checksum update, which
    ''' _atualizarCheckSumDeRegistroPAF then fills from the business object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = RelatorioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Relatorio", SqlDbType.Int, 10, "Cd_Relatorio")
        Return cmd
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update command. It has no parameters, so it can be executed
    ''' as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = RelatorioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlClient.SqlCommand(sql, conexao)
    End Function

#End Region    'Comandos


End Class
