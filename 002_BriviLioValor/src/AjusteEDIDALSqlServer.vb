' Provides SQL Server data access for AjusteEDI records: filtered queries, lookup by key, insert,
' update, delete, an existence check, an identifier query and a checksum query. Each public method
' gets its SQL text from AjusteEDIDALSQL, builds a command on the connection held by the
' BancoDeDados argument, binds parameters and runs it. The query methods bind a filter parameter
' only when its argument is not the type's default, so the SQL text and the bound parameters
' depend on the same argument values. Insert, update and delete first build a command with every
' parameter declared, then fill the values. A SqlException is rethrown as ExecuteSqlException
' built from the failing command and the original exception.
Imports System.Data.SqlClient

''' <summary>
''' Each member runs on BDados.Conexao and does not open or close that connection itself, so the
''' caller controls its lifetime.
''' </summary>
Public Class AjusteEDIDALSqlServer
    Implements IAjusteEDIDAL

    ''' <summary>
    ''' Returns an open reader over the matching rows, and the caller must read it and close it. An
    ''' argument left at its default (0, "" or Nothing) means "do not filter on this", so a filter
    ''' for the value zero cannot be expressed. For example, VlAjusteEDI = 0 returns adjustments of
    ''' every value, not only those equal to zero.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados _
                        , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                        , Optional ByVal DsNumeroCartao As String = "" _
                        , Optional ByVal DtPagamentoOriginalInicial As DateTime = Nothing _
                        , Optional ByVal DtPagamentoOriginalFinal As DateTime = Nothing _
                        , Optional ByVal DtSolicitacaoCancelamentoInicial As DateTime = Nothing _
                        , Optional ByVal DtSolicitacaoCancelamentoFinal As DateTime = Nothing _
                        , Optional ByVal DtTransacaoOriginalInicial As DateTime = Nothing _
                        , Optional ByVal DtTransacaoOriginalFinal As DateTime = Nothing _
                        , Optional ByVal IdAjusteEDI As Integer = 0 _
                        , Optional ByVal IdResumoEletronicoCartaoEDI As Integer = 0 _
                        , Optional ByVal NoResumoDeVendaOriginal As Integer = 0 _
                        , Optional ByVal NoTipoAjusteEDI As Integer = 0 _
                        , Optional ByVal VlAjusteEDI As Decimal = 0 _
                        ) As System.Data.Common.DbDataReader Implements IAjusteEDIDAL._consultar

        ' The builder receives the same arguments used in the binding conditions below. The SQL
        ' text must mention a parameter such as @IdAjusteEDI only in the cases where this method
        ' adds it. If the text uses a parameter that was not added, SQL Server reports an
        ' undeclared variable when the command runs.
        Dim SQL As String = AjusteEDIDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                                        DsNumeroCartao,
                                                        DtPagamentoOriginalInicial,
                                                        DtPagamentoOriginalFinal,
                                                        DtSolicitacaoCancelamentoInicial,
                                                        DtSolicitacaoCancelamentoFinal,
                                                        DtTransacaoOriginalInicial,
                                                        DtTransacaoOriginalFinal,
                                                        IdAjusteEDI,
                                                        IdResumoEletronicoCartaoEDI,
                                                        NoResumoDeVendaOriginal,
                                                        NoTipoAjusteEDI,
                                                        VlAjusteEDI
                                                       )
        ' The command is created on the caller's connection. No transaction is assigned here.
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Filter parameters have no underscore (@CdPessoaUsuaria), unlike the @Cd_ style used by
        ' the insert, update and delete commands. Each name must match the text its builder
        ' produces.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A value that is blank after Trim, such as "   ", counts as absent. When a value is
        ' present, the untrimmed string is the one bound.
        If DsNumeroCartao.Trim <> "" Then
            With comando
                .Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar)
                .Parameters("@DsNumeroCartao").Value = DsNumeroCartao
            End With
        End If

        ' Nothing for a DateTime is DateTime.MinValue. A date range is bound only when both ends
        ' are set. If only the start date is given and the end is left as Nothing, neither
        ' parameter is added and the range does not filter.
        If DtPagamentoOriginalInicial <> Nothing And DtPagamentoOriginalFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtPagamentoOriginalInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtPagamentoOriginalFinal", SqlDbType.DateTime)
                .Parameters("@DtPagamentoOriginalInicial").Value = DtPagamentoOriginalInicial
                .Parameters("@DtPagamentoOriginalFinal").Value = DtPagamentoOriginalFinal
            End With
        End If

        ' Same rule as the payment range: both the start and the end of the cancellation-request
        ' range must be set.
        If DtSolicitacaoCancelamentoInicial <> Nothing And DtSolicitacaoCancelamentoFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtSolicitacaoCancelamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtSolicitacaoCancelamentoFinal", SqlDbType.DateTime)
                .Parameters("@DtSolicitacaoCancelamentoInicial").Value = DtSolicitacaoCancelamentoInicial
                .Parameters("@DtSolicitacaoCancelamentoFinal").Value = DtSolicitacaoCancelamentoFinal
            End With
        End If

        ' Same rule again for the original transaction range: a range with only one end is
        ' ignored.
        If DtTransacaoOriginalInicial <> Nothing And DtTransacaoOriginalFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtTransacaoOriginalInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtTransacaoOriginalFinal", SqlDbType.DateTime)
                .Parameters("@DtTransacaoOriginalInicial").Value = DtTransacaoOriginalInicial
                .Parameters("@DtTransacaoOriginalFinal").Value = DtTransacaoOriginalFinal
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        If NoResumoDeVendaOriginal <> 0 Then
            With comando
                .Parameters.Add("@NoResumoDeVendaOriginal", SqlDbType.Int)
                .Parameters("@NoResumoDeVendaOriginal").Value = NoResumoDeVendaOriginal
            End With
        End If

        If NoTipoAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@NoTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@NoTipoAjusteEDI").Value = NoTipoAjusteEDI
            End With
        End If

        ' The value is bound as SqlDbType.Decimal without a precision or scale, so the bound
        ' value's own decimal places are sent.
        If VlAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@VlAjusteEDI", SqlDbType.Decimal)
                .Parameters("@VlAjusteEDI").Value = VlAjusteEDI
            End With
        End If

        ' Any SqlException is replaced by ExecuteSqlException. That exception's message comes from
        ' MergeSqlEParametro applied to this command and the error, and the original error is
        ' passed as the second argument.
        Try
            Return comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Looks up a single adjustment by its three key parts and returns an open reader that the
    ''' caller must close. A key part passed as 0 is left unbound, using the same rule as
    ''' _consultar. The ByRef arguments are only read, never changed.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdAjusteEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As System.Data.Common.DbDataReader Implements IAjusteEDIDAL._obter
        ' The builder gets the three key values so that its text references only the parameters
        ' bound below.
        Dim SQL As String = AjusteEDIDALSQL._obterSQLSelect(CdPessoaUsuaria, IdAjusteEDI, IdResumoEletronicoCartaoEDI)

        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        Try
            Return comando.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the AjusteEDIBO as a new row. Default-valued fields are stored as NULL: 0 for the
    ''' non-zero-checked integers, Nothing for strings and DateTime.MinValue for dates.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados _
                 , ByRef AjusteEDIBO As AjusteEDIBO) Implements IAjusteEDIDAL._incluir

        ' The factory declares every @..._... parameter with its type and size. Here only the
        ' values are set, so each name used below must be one that the factory declared.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With AjusteEDIBO
            #Region "Incluindo Parametros"
            ' A CdPessoaUsuaria of 0 is written as NULL, not as zero.
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsComprovanteVendaOriginal IsNot Nothing Then
                comando.Parameters("@Ds_ComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal
            Else
                comando.Parameters("@Ds_ComprovanteVendaOriginal").Value = Convert.DBNull
            End If
            If .DsNumeroCartao IsNot Nothing Then
                comando.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
            Else
                comando.Parameters("@Ds_NumeroCartao").Value = Convert.DBNull
            End If
            If .DsNumeroDocumento IsNot Nothing Then
                comando.Parameters("@Ds_NumeroDocumento").Value = .DsNumeroDocumento
            Else
                comando.Parameters("@Ds_NumeroDocumento").Value = Convert.DBNull
            End If
            If .DsTerminal IsNot Nothing Then
                comando.Parameters("@Ds_Terminal").Value = .DsTerminal
            Else
                comando.Parameters("@Ds_Terminal").Value = Convert.DBNull
            End If
            If .DsTipoAjusteEDI IsNot Nothing Then
                comando.Parameters("@Ds_TipoAjusteEDI").Value = .DsTipoAjusteEDI
            Else
                comando.Parameters("@Ds_TipoAjusteEDI").Value = Convert.DBNull
            End If
            ' A date that was never set (01/01/0001) is sent as NULL. That value lies below the
            ' lower limit of the SQL Server datetime type, which starts in 1753.
            If .DtPagamentoOriginal <> Nothing Then
                comando.Parameters("@Dt_PagamentoOriginal").Value = .DtPagamentoOriginal
            Else
                comando.Parameters("@Dt_PagamentoOriginal").Value = Convert.DBNull
            End If
            If .DtSolicitacaoCancelamento <> Nothing Then
                comando.Parameters("@Dt_SolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento
            Else
                comando.Parameters("@Dt_SolicitacaoCancelamento").Value = Convert.DBNull
            End If
            If .DtTransacaoOriginal <> Nothing Then
                comando.Parameters("@Dt_TransacaoOriginal").Value = .DtTransacaoOriginal
            Else
                comando.Parameters("@Dt_TransacaoOriginal").Value = Convert.DBNull
            End If
            ' IsDBNull decides between the field's value and NULL for this field, and also for
            ' NoResumoDeVendaOriginal, NoTipoAjusteEDI and VlAjusteEDI. These fields are not
            ' checked against zero, unlike the Cd, Id and NoLanCcBancaria fields.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' An IdAjusteEDI of 0 is sent as NULL. What the INSERT text does with a NULL key is
            ' set by the SQL from _consultarSQLInsert.
            If .IdAjusteEDI <> 0 Then
                comando.Parameters("@Id_AjusteEDI").Value = .IdAjusteEDI
            Else
                comando.Parameters("@Id_AjusteEDI").Value = Convert.DBNull
            End If
            If .IdResumoEletronicoCartaoEDI <> 0 Then
                comando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
            Else
                comando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoResumoDeVendaOriginal) Then
                comando.Parameters("@No_ResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal
            Else
                comando.Parameters("@No_ResumoDeVendaOriginal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoAjusteEDI) Then
                comando.Parameters("@No_TipoAjusteEDI").Value = .NoTipoAjusteEDI
            Else
                comando.Parameters("@No_TipoAjusteEDI").Value = Convert.DBNull
            End If
            ' A NoLanCcBancaria of 0 is written as NULL.
            If .NoLanCcBancaria <> 0 Then
                comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjusteEDI) Then
                comando.Parameters("@Vl_AjusteEDI").Value = .VlAjusteEDI
            Else
                comando.Parameters("@Vl_AjusteEDI").Value = Convert.DBNull
            End If
            #End Region

        End With

        ' ExecuteNonQuery's row count is discarded, so an insert that affects no rows raises no
        ' error here.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same default-to-NULL mapping as _incluir. Which columns are changed and how the row
    ''' is matched depend on the text from _consultarSQLUpdate.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados _
                 , ByRef AjusteEDIBO As AjusteEDIBO) Implements IAjusteEDIDAL._alterar

        ' The update factory declares the same sixteen parameters as the insert factory. Any field
        ' added to one must also be added to the other, and to both filling blocks.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With AjusteEDIBO
            #Region "Incluindo Parametros"
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsComprovanteVendaOriginal IsNot Nothing Then
                comando.Parameters("@Ds_ComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal
            Else
                comando.Parameters("@Ds_ComprovanteVendaOriginal").Value = Convert.DBNull
            End If
            If .DsNumeroCartao IsNot Nothing Then
                comando.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
            Else
                comando.Parameters("@Ds_NumeroCartao").Value = Convert.DBNull
            End If
            If .DsNumeroDocumento IsNot Nothing Then
                comando.Parameters("@Ds_NumeroDocumento").Value = .DsNumeroDocumento
            Else
                comando.Parameters("@Ds_NumeroDocumento").Value = Convert.DBNull
            End If
            If .DsTerminal IsNot Nothing Then
                comando.Parameters("@Ds_Terminal").Value = .DsTerminal
            Else
                comando.Parameters("@Ds_Terminal").Value = Convert.DBNull
            End If
            If .DsTipoAjusteEDI IsNot Nothing Then
                comando.Parameters("@Ds_TipoAjusteEDI").Value = .DsTipoAjusteEDI
            Else
                comando.Parameters("@Ds_TipoAjusteEDI").Value = Convert.DBNull
            End If
            If .DtPagamentoOriginal <> Nothing Then
                comando.Parameters("@Dt_PagamentoOriginal").Value = .DtPagamentoOriginal
            Else
                comando.Parameters("@Dt_PagamentoOriginal").Value = Convert.DBNull
            End If
            If .DtSolicitacaoCancelamento <> Nothing Then
                comando.Parameters("@Dt_SolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento
            Else
                comando.Parameters("@Dt_SolicitacaoCancelamento").Value = Convert.DBNull
            End If
            If .DtTransacaoOriginal <> Nothing Then
                comando.Parameters("@Dt_TransacaoOriginal").Value = .DtTransacaoOriginal
            Else
                comando.Parameters("@Dt_TransacaoOriginal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The key fields are bound like every other field, so an Id of 0 becomes NULL in the
            ' update as well.
            If .IdAjusteEDI <> 0 Then
                comando.Parameters("@Id_AjusteEDI").Value = .IdAjusteEDI
            Else
                comando.Parameters("@Id_AjusteEDI").Value = Convert.DBNull
            End If
            If .IdResumoEletronicoCartaoEDI <> 0 Then
                comando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
            Else
                comando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoResumoDeVendaOriginal) Then
                comando.Parameters("@No_ResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal
            Else
                comando.Parameters("@No_ResumoDeVendaOriginal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoAjusteEDI) Then
                comando.Parameters("@No_TipoAjusteEDI").Value = .NoTipoAjusteEDI
            Else
                comando.Parameters("@No_TipoAjusteEDI").Value = Convert.DBNull
            End If
            If .NoLanCcBancaria <> 0 Then
                comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAjusteEDI) Then
                comando.Parameters("@Vl_AjusteEDI").Value = .VlAjusteEDI
            Else
                comando.Parameters("@Vl_AjusteEDI").Value = Convert.DBNull
            End If
            #End Region

        End With

        ' As with the insert, the affected-row count is not checked, so an update that matches no
        ' row returns normally.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the rows matched by the three key parts. The values are bound as given, so 0 is sent
    ''' as 0, not as NULL.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados _
                 , ByRef CdPessoaUsuaria As Integer _
                 , ByRef IdAjusteEDI As Integer _
                 , ByRef IdResumoEletronicoCartaoEDI As Integer) Implements IAjusteEDIDAL._excluir

        ' The factory declares the three @..._... parameters. The key values are then assigned
        ' below.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,
                                                               CdPessoaUsuaria,
                                                               IdAjusteEDI,
                                                               IdResumoEletronicoCartaoEDI)
        ' These three names must match those declared in _consultarComandoExcluir and those used
        ' by _consultarSQLDelete.
        With comando
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Id_AjusteEDI").Value = IdAjusteEDI
            .Parameters("@Id_ResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the existence query's first column in its first row converts to a
    ''' non-empty string. Key parts passed as 0 are left unbound, as in _obter.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdAjusteEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Boolean Implements IAjusteEDIDAL._existe
        Dim SQL As String = AjusteEDIDALSQL._existeSQLSelect(CdPessoaUsuaria, IdAjusteEDI, IdResumoEletronicoCartaoEDI)
        Dim comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when no row comes back. VB string comparison treats
            ' Nothing as equal to String.Empty, so "no row" gives False.
            Dim existeCodigo As String = comando.ExecuteScalar
            If existeCodigo <> String.Empty Then Return True
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar result of the identifier query, converted implicitly to Integer. Because
    ''' no parameters are bound, the result does not depend on any record's key.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAjusteEDIDAL._consultarIdentificador
        Dim SQL As String = AjusteEDIDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            ' The Object from ExecuteScalar is narrowed to Integer through VB's implicit
            ' conversion.
            Return comando.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum value selected for the given key, or 0 when the query yields DBNull.
    ''' Key parts passed as 0 are left unbound, following the same rule as the other lookups.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdAjusteEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Integer Implements IAjusteEDIDAL._obterNoCheckSum
        Dim SQL As String = AjusteEDIDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, IdAjusteEDI, IdResumoEletronicoCartaoEDI)
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", System.Data.SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdResumoEletronicoCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", System.Data.SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If
        ' The first ExecuteScalar is used only to test for DBNull. When that result is not DBNull,
        ' the command runs again and the second result is returned, converted to Integer.
        Try
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    #Region "Consultando Comandos DBCommand para CRUD"
    ''' <summary>
    ''' Builds the insert command with all sixteen parameters declared and no values set. The fourth
    ''' argument of Add is the source column name, which is used only if the command is given to a
    ''' data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = AjusteEDIDALSQL._consultarSQLInsert()
        Dim comando As SqlCommand = New SqlCommand(strComando, conexao)
        ' Each declared size is the parameter's Size property, for example 20 for the VarChar
        ' columns and 8 for Ds_Terminal.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ds_ComprovanteVendaOriginal", SqlDbType.VarChar, 20, "Ds_ComprovanteVendaOriginal")
        comando.Parameters.Add("@Ds_NumeroCartao", SqlDbType.VarChar, 20, "Ds_NumeroCartao")
        comando.Parameters.Add("@Ds_NumeroDocumento", SqlDbType.VarChar, 20, "Ds_NumeroDocumento")
        comando.Parameters.Add("@Ds_Terminal", SqlDbType.VarChar, 8, "Ds_Terminal")
        comando.Parameters.Add("@Ds_TipoAjusteEDI", SqlDbType.VarChar, 100, "Ds_TipoAjusteEDI")
        comando.Parameters.Add("@Dt_PagamentoOriginal", SqlDbType.DateTime, 10, "Dt_PagamentoOriginal")
        comando.Parameters.Add("@Dt_SolicitacaoCancelamento", SqlDbType.DateTime, 10, "Dt_SolicitacaoCancelamento")
        comando.Parameters.Add("@Dt_TransacaoOriginal", SqlDbType.DateTime, 10, "Dt_TransacaoOriginal")
        ' Ic_Sincronizado is declared as Bit, so the value assigned in _incluir and _alterar must
        ' convert to a boolean.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_AjusteEDI", SqlDbType.Int, 10, "Id_AjusteEDI")
        comando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI", SqlDbType.Int, 10, "Id_ResumoEletronicoCartaoEDI")
        comando.Parameters.Add("@No_ResumoDeVendaOriginal", SqlDbType.Int, 10, "No_ResumoDeVendaOriginal")
        comando.Parameters.Add("@No_TipoAjusteEDI", SqlDbType.Int, 10, "No_TipoAjusteEDI")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        ' Vl_AjusteEDI is declared as Decimal with size 15, and no precision or scale is set here.
        comando.Parameters.Add("@Vl_AjusteEDI", SqlDbType.Decimal, 15, "Vl_AjusteEDI")
        Return comando
    End Function

    ''' <summary>
    ''' The same parameter set as _consultarComandoIncluir, with the text from _consultarSQLUpdate.
    ''' The two lists must be kept identical so that _alterar can assign every name it uses.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = AjusteEDIDALSQL._consultarSQLUpdate()
        Dim comando As SqlCommand = New SqlCommand(strComando, conexao)
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ds_ComprovanteVendaOriginal", SqlDbType.VarChar, 20, "Ds_ComprovanteVendaOriginal")
        comando.Parameters.Add("@Ds_NumeroCartao", SqlDbType.VarChar, 20, "Ds_NumeroCartao")
        comando.Parameters.Add("@Ds_NumeroDocumento", SqlDbType.VarChar, 20, "Ds_NumeroDocumento")
        comando.Parameters.Add("@Ds_Terminal", SqlDbType.VarChar, 8, "Ds_Terminal")
        comando.Parameters.Add("@Ds_TipoAjusteEDI", SqlDbType.VarChar, 100, "Ds_TipoAjusteEDI")
        comando.Parameters.Add("@Dt_PagamentoOriginal", SqlDbType.DateTime, 10, "Dt_PagamentoOriginal")
        comando.Parameters.Add("@Dt_SolicitacaoCancelamento", SqlDbType.DateTime, 10, "Dt_SolicitacaoCancelamento")
        comando.Parameters.Add("@Dt_TransacaoOriginal", SqlDbType.DateTime, 10, "Dt_TransacaoOriginal")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Id_AjusteEDI", SqlDbType.Int, 10, "Id_AjusteEDI")
        comando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI", SqlDbType.Int, 10, "Id_ResumoEletronicoCartaoEDI")
        comando.Parameters.Add("@No_ResumoDeVendaOriginal", SqlDbType.Int, 10, "No_ResumoDeVendaOriginal")
        comando.Parameters.Add("@No_TipoAjusteEDI", SqlDbType.Int, 10, "No_TipoAjusteEDI")
        comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
        comando.Parameters.Add("@Vl_AjusteEDI", SqlDbType.Decimal, 15, "Vl_AjusteEDI")
        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared. _excluir fills their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef IdAjusteEDI As Integer,
                                              ByRef IdResumoEletronicoCartaoEDI As Integer
                                              ) As System.Data.Common.DbCommand
        Dim strComando As String = AjusteEDIDALSQL._consultarSQLDelete()
        Dim comando As SqlCommand = New SqlCommand(strComando, conexao)
        ' These names use underscores, matching _excluir's assignments and not the underscore-free
        ' names used by the query methods.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Id_AjusteEDI", SqlDbType.Int, 10, "Id_AjusteEDI")
        comando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI", SqlDbType.Int, 10, "Id_ResumoEletronicoCartaoEDI")
        Return comando
    End Function
    #End Region

End Class
