''' <summary>
''' Implements ITEFDAL against SQL Server for TEF records. Each method creates an
''' SqlClient.SqlCommand on BDados.Conexao from SQL text produced by TEFDALSQL, binds any
''' parameters, and runs the command as a reader, a scalar or a non-query. The query methods add a
''' filter parameter only when its value is non-zero or non-blank. The write methods take commands
''' from the private factory functions at the end, which declare the full parameter set; the caller
''' then fills in values from a TEFBO. The connection is never opened or closed here, so it must
''' already be open. A SqlException is always wrapped in an ExecuteSqlException, and readers are
''' handed back still open.
''' </summary>
Public Class TEFDALSqlServer
    Implements ITEFDAL

    ''' <summary>
    ''' Consultar
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                Optional ByVal DsTipoOperacao As String = "", _
                                Optional ByVal NoIdentificacao As Integer = Nothing) As System.Data.Common.DbDataReader Implements ITEFDAL._consultar
        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        ' Each parameter added below must match a placeholder in the text built from these same
        ' three values. An argument left at its default adds no parameter, so it must also be
        ' absent from the generated text.
        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)

        'Parâmetros para filtrar
        If (CdPessoaUsuaria <> Nothing) Then
            ' For an Integer, Nothing means 0, so this filter is bound only for a non-zero code.
            ' For example, CdPessoaUsuaria = 0 leaves @CdPessoaUsuaria out entirely.
            With SqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Trim is called on DsTipoOperacao, so it must not be Nothing. A value of only spaces
        ' counts as empty and adds no parameter. A non-blank value is bound as given, untrimmed.
        If DsTipoOperacao.Trim <> "" Then
            With SqlCmd
                ' No size is declared, so the VarChar length is inferred from the assigned value.
                .Parameters.Add("@DsTipoOperacao", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If

        ' Same zero rule as the user code: NoIdentificacao = 0 is treated as no filter.
        If (NoIdentificacao <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@NoIdentificacao", System.Data.SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If

        Try
            ' ExecuteReader requires BDados.Conexao to be open. The reader is returned unread and
            ' open, so the caller owns it and must close it. Until then the connection cannot run
            ' another command unless multiple active result sets are enabled.
            Dim SqlReader As SqlClient.SqlDataReader
            SqlReader = SqlCmd.ExecuteReader
            Return SqlReader

        Catch ex As SqlClient.SqlException
            ' A database error is rethrown as ExecuteSqlException, whose text merges the command
            ' and its parameters with the SQL error; the original stays as the inner exception.
            ' Every method below repeats this pattern.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception

            ' Any other failure propagates with its own type instead of being wrapped.
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Obter
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef DsTipoOperacao As String,
                             ByRef NoIdentificacao As Integer) As System.Data.Common.DbDataReader Implements ITEFDAL._obter
        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._obterSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        ' Same flow as _consultar, but the text comes from TEFDALSQL._obterSQLSelect and all three
        ' arguments are required. They are passed ByRef but only read, so the caller's variables
        ' are left unchanged.
        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)

        'Parâmetros para filtrar
        If (CdPessoaUsuaria <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The Trim call means DsTipoOperacao must not be Nothing here either. Blank or
        ' whitespace-only input adds no parameter.
        If DsTipoOperacao.Trim <> "" Then
            With SqlCmd
                .Parameters.Add("@DsTipoOperacao", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If

        If (NoIdentificacao <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@NoIdentificacao", System.Data.SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        Try
            Dim SqlReader As SqlClient.SqlDataReader
            SqlReader = SqlCmd.ExecuteReader
            ' The open reader is returned to the caller, who must close it before the connection
            ' is reused.
            Return SqlReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Incluir
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO) Implements ITEFDAL._incluir

        ' The command already has all seventeen parameters declared by _consultarComandoIncluir,
        ' so each assignment below only sets a value. Using a name not declared there would throw
        ' when indexed.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With cmd
            ' Inside this inner With, a leading dot refers to TEFBO. That is why each parameter is
            ' reached through cmd by name.
            With TEFBO
                'Transação Parâmetro
                'Foreige key não utilizar Convert.DbNull.Value quando tiver valor para a mesma            
                If .CdPessoaUsuaria <> Nothing Then
                    ' A zero user code is stored as NULL rather than 0.
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If .DsStatus IsNot Nothing Then
                    cmd.Parameters("@Ds_Status").Value = .DsStatus
                Else
                    cmd.Parameters("@Ds_Status").Value = System.Convert.DBNull
                End If
                ' VB treats Nothing and String.Empty as equal, so both an empty and a Nothing
                ' DsTipoOperacao become NULL. A whitespace-only value is sent as it is.
                If (.DsTipoOperacao <> String.Empty) Then
                    cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
                Else
                    cmd.Parameters("@Ds_TipoOperacao").Value = System.Convert.DBNull
                End If
                ' For a DateTime property, comparing with Nothing compares with the type's
                ' default, its minimum value. An unset date therefore becomes NULL instead of
                ' being sent as that minimum.
                If .DtPreDatado <> Nothing Then
                    cmd.Parameters("@Dt_PreDatado").Value = .DtPreDatado
                Else
                    cmd.Parameters("@Dt_PreDatado").Value = System.Convert.DBNull
                End If
                If .DtTransacao <> Nothing Then
                    cmd.Parameters("@Dt_Transacao").Value = .DtTransacao
                Else
                    cmd.Parameters("@Dt_Transacao").Value = System.Convert.DBNull
                End If
                If .HrTransacaoHost <> Nothing Then
                    cmd.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
                Else
                    cmd.Parameters("@Hr_TransacaoHost").Value = System.Convert.DBNull
                End If
                If .HrTransacaoLocal <> Nothing Then
                    cmd.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
                Else
                    cmd.Parameters("@Hr_TransacaoLocal").Value = System.Convert.DBNull
                End If
                ' IsDBNull is true only when the property holds DBNull.Value itself. Unlike the <>
                ' Nothing checks, a value of 0 here is sent as 0, not NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                ' String properties tested with IsNot Nothing send an empty string as an empty
                ' value, not NULL. This differs from DsTipoOperacao above.
                If .NmRede IsNot Nothing Then
                    cmd.Parameters("@Nm_Rede").Value = .NmRede
                Else
                    cmd.Parameters("@Nm_Rede").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoAutorizacao) Then
                    cmd.Parameters("@No_Autorizacao").Value = .NoAutorizacao
                Else
                    cmd.Parameters("@No_Autorizacao").Value = System.Convert.DBNull
                End If
                ' A zero NoIdentificacao becomes NULL, by the same Integer-default rule as the
                ' user code.
                If .NoIdentificacao <> Nothing Then
                    cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
                Else
                    cmd.Parameters("@No_Identificacao").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoLote) Then
                    cmd.Parameters("@No_Lote").Value = .NoLote
                Else
                    cmd.Parameters("@No_Lote").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoRecebimento) Then
                    cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoParcelamento) Then
                    cmd.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
                Else
                    cmd.Parameters("@No_TipoParcelamento").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoTransacao) Then
                    cmd.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
                Else
                    cmd.Parameters("@No_TipoTransacao").Value = System.Convert.DBNull
                End If
                If .NoTransacao IsNot Nothing Then
                    cmd.Parameters("@No_Transacao").Value = .NoTransacao
                Else
                    cmd.Parameters("@No_Transacao").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtParcelas) Then
                    cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
                Else
                    cmd.Parameters("@Qt_Parcelas").Value = System.Convert.DBNull
                End If

            End With

            Try
                ' Runs the INSERT on BDados.Conexao. The affected-row count is discarded, so no
                ' check is made that a row was actually added.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Alterar
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO) Implements ITEFDAL._alterar

        ' Binds exactly as _incluir does, column for column and with the same
        ' zero-or-empty-to-NULL rules, but on the UPDATE command from _consultarComandoAtualizar.
        ' A change to one binding list normally needs the same change in the other.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With cmd
            With TEFBO
                'Transação Parâmetro
                'Foreige key não utilizar Convert.DbNull.Value quando tiver valor para a mesma                     
                If .CdPessoaUsuaria <> Nothing Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                If .DsStatus IsNot Nothing Then
                    cmd.Parameters("@Ds_Status").Value = .DsStatus
                Else
                    cmd.Parameters("@Ds_Status").Value = System.Convert.DBNull
                End If
                ' Nothing and an empty string both become NULL here, as in _incluir.
                If (.DsTipoOperacao <> String.Empty) Then
                    cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
                Else
                    cmd.Parameters("@Ds_TipoOperacao").Value = System.Convert.DBNull
                End If
                If .DtPreDatado <> Nothing Then
                    cmd.Parameters("@Dt_PreDatado").Value = .DtPreDatado
                Else
                    cmd.Parameters("@Dt_PreDatado").Value = System.Convert.DBNull
                End If
                If .DtTransacao <> Nothing Then
                    cmd.Parameters("@Dt_Transacao").Value = .DtTransacao
                Else
                    cmd.Parameters("@Dt_Transacao").Value = System.Convert.DBNull
                End If
                If .HrTransacaoHost <> Nothing Then
                    cmd.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
                Else
                    cmd.Parameters("@Hr_TransacaoHost").Value = System.Convert.DBNull
                End If
                If .HrTransacaoLocal <> Nothing Then
                    cmd.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
                Else
                    cmd.Parameters("@Hr_TransacaoLocal").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
                End If
                If .NmRede IsNot Nothing Then
                    cmd.Parameters("@Nm_Rede").Value = .NmRede
                Else
                    cmd.Parameters("@Nm_Rede").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoAutorizacao) Then
                    cmd.Parameters("@No_Autorizacao").Value = .NoAutorizacao
                Else
                    cmd.Parameters("@No_Autorizacao").Value = System.Convert.DBNull
                End If
                If .NoIdentificacao <> Nothing Then
                    cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
                Else
                    cmd.Parameters("@No_Identificacao").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoLote) Then
                    cmd.Parameters("@No_Lote").Value = .NoLote
                Else
                    cmd.Parameters("@No_Lote").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoRecebimento) Then
                    cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    cmd.Parameters("@No_Recebimento").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoParcelamento) Then
                    cmd.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
                Else
                    cmd.Parameters("@No_TipoParcelamento").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoTransacao) Then
                    cmd.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
                Else
                    cmd.Parameters("@No_TipoTransacao").Value = System.Convert.DBNull
                End If
                If .NoTransacao IsNot Nothing Then
                    cmd.Parameters("@No_Transacao").Value = .NoTransacao
                Else
                    cmd.Parameters("@No_Transacao").Value = System.Convert.DBNull
                End If
                If Not IsDBNull(.QtParcelas) Then
                    cmd.Parameters("@Qt_Parcelas").Value = .QtParcelas
                Else
                    cmd.Parameters("@Qt_Parcelas").Value = System.Convert.DBNull
                End If

            End With

            Try
                ' The number of rows updated is not checked. An update that matches no row
                ' completes without error.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Excluir
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef DsTipoOperacao As String,
                         ByRef NoIdentificacao As Integer) Implements ITEFDAL._excluir
        ' The DELETE command arrives with its three parameters declared. They are filled directly,
        ' without the zero-to-NULL mapping used by _incluir, so a 0 argument is sent as 0.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, _
            CdPessoaUsuaria,
            DsTipoOperacao,
            NoIdentificacao)
        With cmd
            'Transação Parâmetro
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Ds_TipoOperacao").Value = DsTipoOperacao
            .Parameters("@No_Identificacao").Value = NoIdentificacao


            Try
                ' Rows deleted are not counted, so deleting a row that does not exist raises no
                ' error.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Existe
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef DsTipoOperacao As String,
                             ByRef NoIdentificacao As Integer) As Boolean Implements ITEFDAL._existe

        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._existeSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        ' Filters are built with the same zero and blank rules as _consultar, against the text
        ' from TEFDALSQL._existeSQLSelect.
        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)
        'Parâmetros para filtrar
        If (CdPessoaUsuaria <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If DsTipoOperacao.Trim <> "" Then
            With SqlCmd
                .Parameters.Add("@DsTipoOperacao", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If

        If (NoIdentificacao <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@NoIdentificacao", System.Data.SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If

        Try
            ' The scalar is converted to String. When the query returns no row, the scalar is
            ' Nothing, which VB compares equal to String.Empty, so the method returns False. Any
            ' non-empty first column, for example 1, returns True.
            Dim cretorno As String
            cretorno = SqlCmd.ExecuteScalar
            If cretorno <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Consultar Identificador
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITEFDAL._consultarIdentificador

        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._consultarSQLSelectIdentificador()

        ' Runs a parameterless query and returns its first column, converted implicitly to
        ' Integer. When there is no row the scalar is Nothing, which converts to 0.
        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)
        Try
            Return SqlCmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "NFCe"

#Region "CheckSum"

#Region "Obter"

    ''' <summary>
    ''' Returns the first column of the checksum query, with filters built by the same zero and
    ''' blank rules as _consultar. The result is 0 when that column is DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef DsTipoOperacao As String,
                                      ByRef NoIdentificacao As Integer) As Integer Implements ITEFDAL._obterNoCheckSum

        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)

        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)

        'Parâmetros para filtrar
        If (CdPessoaUsuaria <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsTipoOperacao.Trim <> "" Then
            With SqlCmd
                .Parameters.Add("@DsTipoOperacao", System.Data.SqlDbType.VarChar)
                .Parameters("@DsTipoOperacao").Value = DsTipoOperacao
            End With
        End If

        If (NoIdentificacao <> Nothing) Then
            With SqlCmd
                .Parameters.Add("@NoIdentificacao", System.Data.SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If

        Try
            ' The query runs once to test for DBNull. If the result is not DBNull, the query runs
            ' a second time, and that second result is converted to Integer and returned. For
            ' example, DBNull on the first run gives 0.
            If (IsDBNull(SqlCmd.ExecuteScalar)) Then
                Return 0
            Else
                Return SqlCmd.ExecuteScalar
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Atualizar"

    ''' <summary>
    ''' Fills the three values from TEFBO into the command built by
    ''' _obterComandoCheckSumDeRegistroPAF, then runs it as a non-query.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO) Implements ITEFDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With cmd
            With TEFBO
                'Transação Parâmetro
                'Foreige key não utilizar Convert.DbNull.Value quando tiver valor para a mesma                     
                If .CdPessoaUsuaria <> Nothing Then
                    ' A zero code becomes NULL, as in _incluir.
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
                End If
                ' The test here is IsNot Nothing rather than <> String.Empty. An empty
                ' DsTipoOperacao is therefore sent as an empty string, not NULL, unlike in
                ' _incluir and _alterar.
                If .DsTipoOperacao IsNot Nothing Then
                    cmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
                Else
                    cmd.Parameters("@Ds_TipoOperacao").Value = System.Convert.DBNull
                End If
                If .NoIdentificacao <> Nothing Then
                    cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
                Else
                    cmd.Parameters("@No_Identificacao").Value = System.Convert.DBNull
                End If
            End With

            Try
                ' The affected-row count is ignored, so an update that matches nothing completes
                ' silently.
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub


    ''' <summary>
    ''' No parameters are bound. The whole statement comes from
    ''' TEFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL by way of
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITEFDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With cmd
            Try
                .ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
#End Region

#Region "Validar"
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITEFDAL._validarCheckSumDeTabelaPAF
        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)

        ' Starts False and becomes True only on a zero result.
        Dim result As Boolean = False

        Try
            ' The comparison is late-bound on the Object returned by ExecuteScalar. For example, a
            ' result of 0 gives True and 5 gives False. A result that cannot be compared with 0
            ' raises an exception, which the general Catch rethrows.
            If SqlCmd.ExecuteScalar = 0 Then
                result = True
            End If
            Return result
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Unlike the filter methods, all three parameters are always declared and bound here. A zero
    ''' code, a Nothing operation type or a zero identification is sent as NULL, so every TEFBO uses
    ''' the same command shape.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TEFBO As TEFBO) As Boolean Implements ITEFDAL._validarCheckSumDeRegistroPAF
        'Gerar SQL Select    
        Dim cSQLSelect As String = TEFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim SqlCmd As New SqlClient.SqlCommand(cSQLSelect,
                                               BDados.Conexao)
        ' result stays False unless the scalar equals 0.
        Dim result As Boolean
        ' Types and sizes match the declarations in the INSERT and UPDATE factories below.
        SqlCmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCmd.Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
        SqlCmd.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        With TEFBO
            'Transação Parâmetro
            'Foreige key não utilizar Convert.DbNull.Value quando tiver valor para a mesma                     
            If .CdPessoaUsuaria <> Nothing Then
                SqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                SqlCmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .DsTipoOperacao IsNot Nothing Then
                SqlCmd.Parameters("@Ds_TipoOperacao").Value = .DsTipoOperacao
            Else
                SqlCmd.Parameters("@Ds_TipoOperacao").Value = System.Convert.DBNull
            End If
            If .NoIdentificacao <> Nothing Then
                SqlCmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                SqlCmd.Parameters("@No_Identificacao").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' Example: a scalar of 0 returns True, and a scalar of 2 returns False.
            If (SqlCmd.ExecuteScalar = 0) Then
                result = True
            End If
            Return result
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(SqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#End Region

#End Region

#Region "Funções Privadas"

    ''' <summary>
    ''' Creates the INSERT command on the given connection. Every parameter is declared with type,
    ''' size and source column but no value, and _incluir must set all seventeen values before
    ''' executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' Gerar SQL INSERT
        Dim cSQLInsert As String = TEFDALSQL._consultarSQLInsert()

        Dim cmd As New SqlClient.SqlCommand(cSQLInsert, conexao)

        'Parâmetros
        With (cmd)
            ' Source-column names matter only when a data adapter drives this command. With direct
            ' execution, only the values assigned in _incluir are sent.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Declared sizes cap the string length sent: Ds_Status and Ds_TipoOperacao at 3
            ' characters, Nm_Rede at 8, No_Transacao at 12. Longer values are cut to that size.
            .Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            ' Size has no effect on fixed-size types such as DateTime, Int and Bit.
            .Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
            .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
            .Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
            .Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
            .Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
            .Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
            .Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
            .Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same seventeen parameters as the INSERT factory, so _alterar can use the
    ''' identical binding code. The names must stay in step with the placeholders in the UPDATE
    ''' text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' Gerar SQL UPDATE 
        Dim cSQLUpdate As String = TEFDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlClient.SqlCommand(cSQLUpdate, conexao)

        'Parâmetros
        With (cmd)
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Status", SqlDbType.VarChar, 3, "Ds_Status")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@Dt_PreDatado", SqlDbType.DateTime, 10, "Dt_PreDatado")
            .Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
            .Parameters.Add("@Hr_TransacaoHost", SqlDbType.DateTime, 10, "Hr_TransacaoHost")
            .Parameters.Add("@Hr_TransacaoLocal", SqlDbType.DateTime, 10, "Hr_TransacaoLocal")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 8, "Nm_Rede")
            .Parameters.Add("@No_Autorizacao", SqlDbType.Int, 10, "No_Autorizacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
            .Parameters.Add("@No_Lote", SqlDbType.Int, 10, "No_Lote")
            .Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
            .Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
            .Parameters.Add("@No_TipoTransacao", SqlDbType.Int, 10, "No_TipoTransacao")
            .Parameters.Add("@No_Transacao", SqlDbType.VarChar, 12, "No_Transacao")
            .Parameters.Add("@Qt_Parcelas", SqlDbType.Int, 10, "Qt_Parcelas")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the three parameters for the DELETE text with no values; _excluir sets them before
    ''' execution.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, _
                                              ByRef CdPessoaUsuaria As Integer, _
                                              ByRef DsTipoOperacao As String, _
                                              ByRef NoIdentificacao As Integer) As System.Data.Common.DbCommand
        ' Gerar SQL DELETE
        Dim cSQLDelete As String = TEFDALSQL._consultarSQLDelete()

        Dim cmd As New SqlClient.SqlCommand(cSQLDelete, conexao)

        'Parâmetros
        With (cmd)
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the three parameters that _atualizarCheckSumDeRegistroPAF fills from TEFBO before
    ''' running the checksum update.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' Gerar SQL UPDATE
        Dim cSQLUpDate As String = TEFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(cSQLUpDate, conexao)

        'Parâmetros
        With (cmd)
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoOperacao", SqlDbType.VarChar, 3, "Ds_TipoOperacao")
            .Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Returns the checksum-table update command with no parameters, so its SQL text must contain
    ''' no placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' Gerar SQL UPDATE
        Dim cSQLUpDate As String = TEFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlClient.SqlCommand(cSQLUpDate, conexao)

        Return cmd
    End Function

#End Region

End Class
