' Reads and writes TEF transaction rows in SQL Server through SqlClient commands bound to the open
' connection that the BancoDeDados argument carries. Each method that implements ITransacaoTEFDAL
' gets its SQL text from TransacaoTEFDALSQL, adds typed parameters whose names must match the
' placeholders in that text, and runs it as a reader, a scalar or a non-query. The full-row insert
' and update copy a TransacaoTEFBO into a command whose parameters the private builders at the end
' declare in advance. The narrower methods add their parameters inline. Readers go back to the
' caller still open, and a SqlException is rethrown as ExecuteSqlException with the original as
' its inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member that implements ITransacaoTEFDAL is declared Private, so other code can reach this
''' behaviour only through an ITransacaoTEFDAL reference and never by calling the class directly.
''' </summary>
Public Class TransacaoTEFDALSqlServer
    Implements ITransacaoTEFDAL

#Region "Consultar"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoBinCartao As Integer = 0, Optional ByVal NoTransacaoTEF As Integer = 0, Optional ByVal VlTransacao As Decimal = 0, Optional ByVal NoAndamentoTransacaoTEF As Integer = 0, Optional ByVal IcTransacaoTEFDeCancelamentoIsNULL As Boolean = False, Optional ByVal IcTop5 As Boolean = False) As Data.Common.DbDataReader Implements ITransacaoTEFDAL._consultar

        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoBinCartao, NoTransacaoTEF, VlTransacao, NoAndamentoTransacaoTEF, IcTransacaoTEFDeCancelamentoIsNULL, IcTop5)

        ' The command is created on BDados.Conexao as it stands; no transaction is assigned to it
        ' here, and the connection must already be open before ExecuteReader is called.
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' A zero user code counts as no filter, so zero itself can never be searched for as a real
        ' value through this method.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The same zero-means-absent rule applies to the card BIN filter.
        If NoBinCartao <> 0 Then
            With comando
                .Parameters.Add("@NoBinCartao", Data.SqlDbType.Int)
                .Parameters("@NoBinCartao").Value = NoBinCartao
            End With
        End If

        ' A zero transaction number leaves @NoTransacaoTEF out, and the query then selects across
        ' transaction numbers as far as the generated text allows.
        If NoTransacaoTEF <> 0 Then
            With comando
                .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
                .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
            End With
        End If

        ' An amount of exactly 0 is treated as no filter, so transactions worth zero cannot be
        ' selected by amount here.
        If VlTransacao <> 0 Then
            With comando
                .Parameters.Add("@VlTransacao", Data.SqlDbType.Decimal)
                .Parameters("@VlTransacao").Value = VlTransacao
            End With
        End If

        ' A zero progress status adds no parameter, like the other numeric filters.
        If NoAndamentoTransacaoTEF <> 0 Then
            With comando
                .Parameters.Add("@NoAndamentoTransacaoTEF", Data.SqlDbType.Int)
                .Parameters("@NoAndamentoTransacaoTEF").Value = NoAndamentoTransacaoTEF
            End With
        End If

        Try
            ' The reader is returned open, and the caller must close it. Without multiple active
            ' result sets the connection cannot run another command until that happens.
            Return comando.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            ' Only SqlException is wrapped. The new ExecuteSqlException takes its message from
            ' Conversor.ParaString.MergeSqlEParametro, built from this command and the original
            ' error, and keeps the original as inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Any other exception goes back to the caller as the same exception type, without the
            ' SQL wrapper.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for one user code and transaction number. Both keys are ByRef but
    ''' never reassigned, so the caller's variables are not changed. A zero key adds no parameter,
    ''' so if _obterSQLSelect still names that placeholder, SQL Server rejects the command as
    ''' missing a declared parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Data.Common.DbDataReader Implements ITransacaoTEFDAL._obter
        Dim sql As String
        sql = TransacaoTEFDALSQL._obterSQLSelect(CdPessoaUsuaria, NoTransacaoTEF)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Same zero rule as the user code: NoTransacaoTEF = 0 sends no @NoTransacaoTEF at all.
        If NoTransacaoTEF <> 0 Then
            With comando
                .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
                .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
            End With
        End If

        Try
            ' As in _consultar, closing the returned reader is the caller's job.
            Return comando.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The text from _consultarTransacaoTEFDePreAbastecimentoSQL takes no arguments, so it is the
    ''' same whatever values are passed, while the parameters still depend on them. A zero
    ''' CdPessoaUsuaria or CdCaixa leaves its placeholder undeclared, and SQL Server rejects the
    ''' command if the fixed text references it.
    ''' </summary>
    Private Function _consultarTransacaoTEFDePreAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader Implements ITransacaoTEFDAL._consultarTransacaoTEFDePreAbastecimento
        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarTransacaoTEFDePreAbastecimentoSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCaixa <> 0 Then
            With comando
                .Parameters.Add("@CdCaixa", Data.SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' The open reader is handed to the caller, who must close it before the connection
            ' runs anything else.
            Return comando.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one full row from a TransacaoTEFBO. The command, with every parameter typed and
    ''' sized, comes from _consultarComandoIncluir, and this method only assigns values. A new
    ''' column therefore needs a declaration there, a value here and a placeholder in
    ''' _consultarSQLInsert. Empty values follow three rules: a default-value test, a DBNull test,
    ''' and a Nothing test for strings, and each rule decides between NULL, an empty string and the
    ''' value itself.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransacaoTEFBO As TransacaoTEFBO) Implements ITransacaoTEFDAL._incluir
        Dim Comando As Data.Common.DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)
        ' Inside the inner With, a leading dot refers to TransacaoTEFBO, so the command is always
        ' written out in full as Comando.
        With Comando
            With TransacaoTEFBO
                ' Comparing with Nothing tests for the type's default, so a numeric zero or a
                ' DateTime at its minimum value is stored as NULL instead of the literal. Example:
                ' CdPessoaUsuaria = 0 writes NULL, and 12 writes 12.
                If Not (.CdPessoaUsuaria = Nothing) Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    ' DBNull.Value is assigned rather than leaving Value unset, because SqlClient
                    ' treats a parameter with no value as not supplied and rejects the statement.
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                ' A DtTransacao left at the default date becomes NULL, and any date that was set
                ' is written as given.
                If Not (.DtTransacao = Nothing) Then
                    Comando.Parameters("@Dt_Transacao").Value = .DtTransacao
                Else
                    Comando.Parameters("@Dt_Transacao").Value = DBNull.Value
                End If
                ' The host and local times follow the same default-date rule, each on its own, so
                ' one can be NULL while the other is filled.
                If Not (.HrTransacaoHost = Nothing) Then
                    Comando.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
                Else
                    Comando.Parameters("@Hr_TransacaoHost").Value = DBNull.Value
                End If
                If Not (.HrTransacaoLocal = Nothing) Then
                    Comando.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
                Else
                    Comando.Parameters("@Hr_TransacaoLocal").Value = DBNull.Value
                End If
                ' IsDBNull is True only for DBNull itself, so this rule writes NULL only when the
                ' property holds DBNull. A zero or False is sent as that value, unlike the
                ' default-value tests above.
                If IsDBNull(.IcConciliadoComExtratoEletronicoCartao) = False Then
                    Comando.Parameters("@Ic_ConciliadoComExtratoEletronicoCartao").Value = .IcConciliadoComExtratoEletronicoCartao
                Else
                    Comando.Parameters("@Ic_ConciliadoComExtratoEletronicoCartao").Value = DBNull.Value
                End If
                If IsDBNull(.IcSincronizado) = False Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                ' A missing NmBandeira is stored as an empty string, not NULL. NmRede, NoTransacao
                ' and NoTransacaoCancelada follow this rule, while NmPortador and the Ds fields
                ' further down write NULL instead.
                If .NmBandeira IsNot Nothing Then
                    Comando.Parameters("@Nm_Bandeira").Value = .NmBandeira
                Else
                    Comando.Parameters("@Nm_Bandeira").Value = String.Empty
                End If
                If .NmRede IsNot Nothing Then
                    Comando.Parameters("@Nm_Rede").Value = .NmRede
                Else
                    Comando.Parameters("@Nm_Rede").Value = String.Empty
                End If
                If IsDBNull(.NoBDFezAtualizacao) = False Then
                    Comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
                Else
                    Comando.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
                End If
                ' The card BIN uses the DBNull rule, so a zero BIN is stored as 0, not NULL.
                If IsDBNull(.NoBinCartao) = False Then
                    Comando.Parameters("@No_BinCartao").Value = .NoBinCartao
                Else
                    Comando.Parameters("@No_BinCartao").Value = DBNull.Value
                End If
                If IsDBNull(.NoOrigemTransacao) = False Then
                    Comando.Parameters("@No_OrigemTransacao").Value = .NoOrigemTransacao
                Else
                    Comando.Parameters("@No_OrigemTransacao").Value = DBNull.Value
                End If
                ' NoRecebimento uses the default-value rule, so a zero receipt number is saved as
                ' NULL rather than 0.
                If Not (.NoRecebimento = Nothing) Then
                    Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    Comando.Parameters("@No_Recebimento").Value = DBNull.Value
                End If
                If IsDBNull(.NoTipoParcelamento) = False Then
                    Comando.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
                Else
                    Comando.Parameters("@No_TipoParcelamento").Value = DBNull.Value
                End If
                If IsDBNull(.NoTipoTransacao) = False Then
                    Comando.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
                Else
                    Comando.Parameters("@No_TipoTransacao").Value = DBNull.Value
                End If
                ' An absent NoTransacao becomes an empty string, which the VarChar(12) parameter
                ' sends as zero-length text.
                If .NoTransacao IsNot Nothing Then
                    Comando.Parameters("@No_Transacao").Value = .NoTransacao
                Else
                    Comando.Parameters("@No_Transacao").Value = String.Empty
                End If
                If .NoTransacaoCancelada IsNot Nothing Then
                    Comando.Parameters("@No_TransacaoCancelada").Value = .NoTransacaoCancelada
                Else
                    Comando.Parameters("@No_TransacaoCancelada").Value = String.Empty
                End If
                ' A zero NoTransacaoTEF is written as NULL. This number, together with
                ' CdPessoaUsuaria, is the pair that _excluir, _existe and _obter take as
                ' arguments.
                If Not (.NoTransacaoTEF = Nothing) Then
                    Comando.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
                Else
                    Comando.Parameters("@No_TransacaoTEF").Value = DBNull.Value
                End If
                ' The cancellation link also becomes NULL when it is zero.
                If Not (.NoTransacaoTEFDeCancelamento = Nothing) Then
                    Comando.Parameters("@No_TransacaoTEFDeCancelamento").Value = .NoTransacaoTEFDeCancelamento
                Else
                    Comando.Parameters("@No_TransacaoTEFDeCancelamento").Value = DBNull.Value
                End If
                ' Quantities and the three money fields use the DBNull rule, so an amount of 0 is
                ' stored as 0 and not as NULL.
                If IsDBNull(.QtParcelas) = False Then
                    Comando.Parameters("@Qt_Parcelas").Value = .QtParcelas
                Else
                    Comando.Parameters("@Qt_Parcelas").Value = DBNull.Value
                End If
                If IsDBNull(.VlDesconto) = False Then
                    Comando.Parameters("@Vl_Desconto").Value = .VlDesconto
                Else
                    Comando.Parameters("@Vl_Desconto").Value = DBNull.Value
                End If
                If IsDBNull(.VlTransacao) = False Then
                    Comando.Parameters("@Vl_Transacao").Value = .VlTransacao
                Else
                    Comando.Parameters("@Vl_Transacao").Value = DBNull.Value
                End If
                If IsDBNull(.VlTroco) = False Then
                    Comando.Parameters("@Vl_Troco").Value = .VlTroco
                Else
                    Comando.Parameters("@Vl_Troco").Value = DBNull.Value
                End If
                If IsDBNull(.NoBinCartao2) = False Then
                    Comando.Parameters("@No_BinCartao2").Value = .NoBinCartao2
                Else
                    Comando.Parameters("@No_BinCartao2").Value = DBNull.Value
                End If
                If IsDBNull(.NoIdentificacao) = False Then
                    Comando.Parameters("@No_Identificacao").Value = .NoIdentificacao
                Else
                    Comando.Parameters("@No_Identificacao").Value = DBNull.Value
                End If
                If IsDBNull(.NoAndamentoTransacaoTEF) = False Then
                    Comando.Parameters("@No_AndamentoTransacaoTEF").Value = .NoAndamentoTransacaoTEF
                Else
                    Comando.Parameters("@No_AndamentoTransacaoTEF").Value = DBNull.Value
                End If
                ' NmPortador is checked against Nothing like NmBandeira, but its empty case writes
                ' NULL rather than an empty string.
                If .NmPortador IsNot Nothing Then
                    Comando.Parameters("@Nm_Portador").Value = .NmPortador
                Else
                    Comando.Parameters("@Nm_Portador").Value = DBNull.Value
                End If
                If .DsAutorizacao IsNot Nothing Then
                    Comando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
                Else
                    Comando.Parameters("@Ds_Autorizacao").Value = DBNull.Value
                End If

                ' The <> Nothing form behaves like Not (= Nothing): a CdAbastecimento at its
                ' default, such as 0, becomes NULL.
                If .CdAbastecimento <> Nothing Then
                    Comando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
                Else
                    Comando.Parameters("@Cd_Abastecimento").Value = DBNull.Value
                End If
                ' The operator message and both print copies map Nothing to NULL. An empty but
                ' non-Nothing string is sent as an empty string.
                If .DsMensagemOperador IsNot Nothing Then
                    Comando.Parameters("@Ds_MensagemOperador").Value = .DsMensagemOperador
                Else
                    Comando.Parameters("@Ds_MensagemOperador").Value = DBNull.Value
                End If
                If .DsImpressaoVia1 IsNot Nothing Then
                    Comando.Parameters("@Ds_ImpressaoVia1").Value = .DsImpressaoVia1
                Else
                    Comando.Parameters("@Ds_ImpressaoVia1").Value = DBNull.Value
                End If
                If .DsImpressaoVia2 IsNot Nothing Then
                    Comando.Parameters("@Ds_ImpressaoVia2").Value = .DsImpressaoVia2
                Else
                    Comando.Parameters("@Ds_ImpressaoVia2").Value = DBNull.Value
                End If

                ' CdTipoNF, NoNota, CdContaAReceber and CdCaixa all use the default-value rule, so
                ' each zero is stored as NULL. CdTipoNF and NoNota are also the values
                ' _oberRecebimentoTEFSeExistir takes as parameters.
                If .CdTipoNF <> Nothing Then
                    Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
                Else
                    Comando.Parameters("@Cd_TipoNF").Value = DBNull.Value
                End If

                If .NoNota <> Nothing Then
                    Comando.Parameters("@No_Nota").Value = .NoNota
                Else
                    Comando.Parameters("@No_Nota").Value = DBNull.Value
                End If

                If .CdContaAReceber <> Nothing Then
                    Comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    Comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
                End If

                If .CdCaixa <> Nothing Then
                    Comando.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    Comando.Parameters("@Cd_Caixa").Value = DBNull.Value
                End If

                ' IcPreRecebimento uses the DBNull rule, so False is sent to the Bit parameter as
                ' 0, not as NULL.
                If IsDBNull(.IcPreRecebimento) = False Then
                    Comando.Parameters("@Ic_PreRecebimento").Value = .IcPreRecebimento
                Else
                    Comando.Parameters("@Ic_PreRecebimento").Value = DBNull.Value
                End If

                ' The Sitef brand code also keeps a zero as 0 under the DBNull rule.
                If IsDBNull(.CdBandeiraSitef) = False Then
                    Comando.Parameters("@Cd_BandeiraSitef").Value = .CdBandeiraSitef
                Else
                    Comando.Parameters("@Cd_BandeiraSitef").Value = DBNull.Value
                End If

            End With
            ' Execution comes only after all parameters declared by _consultarComandoIncluir have
            ' a value; skipping an assignment above leaves Value unset, and the insert is
            ' rejected.
            Try
                ' The affected-row count from ExecuteNonQuery is not checked.
                Comando.ExecuteNonQuery()
            Catch ex As Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates one full row from a TransacaoTEFBO. It uses the same field rules as _incluir, but on
    ''' the command from _consultarComandoAtualizar, whose parameter list matches the insert one.
    ''' Which rows change is decided by the text of _consultarSQLUpdate. A rule changed in one of
    ''' the two methods must be copied to the other, or the same TransacaoTEFBO is stored
    ''' differently on insert and on update.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransacaoTEFBO As TransacaoTEFBO) Implements ITransacaoTEFDAL._alterar
        Dim Comando As Data.Common.DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)
        With Comando
            With TransacaoTEFBO
                ' As in _incluir, a zero CdPessoaUsuaria is sent as NULL here too.
                If Not (.CdPessoaUsuaria = Nothing) Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If Not (.DtTransacao = Nothing) Then
                    Comando.Parameters("@Dt_Transacao").Value = .DtTransacao
                Else
                    Comando.Parameters("@Dt_Transacao").Value = DBNull.Value
                End If
                If Not (.HrTransacaoHost = Nothing) Then
                    Comando.Parameters("@Hr_TransacaoHost").Value = .HrTransacaoHost
                Else
                    Comando.Parameters("@Hr_TransacaoHost").Value = DBNull.Value
                End If
                If Not (.HrTransacaoLocal = Nothing) Then
                    Comando.Parameters("@Hr_TransacaoLocal").Value = .HrTransacaoLocal
                Else
                    Comando.Parameters("@Hr_TransacaoLocal").Value = DBNull.Value
                End If
                If IsDBNull(.IcConciliadoComExtratoEletronicoCartao) = False Then
                    Comando.Parameters("@Ic_ConciliadoComExtratoEletronicoCartao").Value = .IcConciliadoComExtratoEletronicoCartao
                Else
                    Comando.Parameters("@Ic_ConciliadoComExtratoEletronicoCartao").Value = DBNull.Value
                End If
                If IsDBNull(.IcSincronizado) = False Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
                End If
                ' Empty-string rule again: a Nothing brand or network name is written as an empty
                ' string, not NULL.
                If .NmBandeira IsNot Nothing Then
                    Comando.Parameters("@Nm_Bandeira").Value = .NmBandeira
                Else
                    Comando.Parameters("@Nm_Bandeira").Value = String.Empty
                End If
                If .NmRede IsNot Nothing Then
                    Comando.Parameters("@Nm_Rede").Value = .NmRede
                Else
                    Comando.Parameters("@Nm_Rede").Value = String.Empty
                End If
                If IsDBNull(.NoBDFezAtualizacao) = False Then
                    Comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
                Else
                    Comando.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
                End If
                If IsDBNull(.NoBinCartao) = False Then
                    Comando.Parameters("@No_BinCartao").Value = .NoBinCartao
                Else
                    Comando.Parameters("@No_BinCartao").Value = DBNull.Value
                End If
                If IsDBNull(.NoOrigemTransacao) = False Then
                    Comando.Parameters("@No_OrigemTransacao").Value = .NoOrigemTransacao
                Else
                    Comando.Parameters("@No_OrigemTransacao").Value = DBNull.Value
                End If
                ' A zero NoRecebimento is sent as NULL, matching the insert mapping.
                If Not (.NoRecebimento = Nothing) Then
                    Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    Comando.Parameters("@No_Recebimento").Value = DBNull.Value
                End If
                If IsDBNull(.NoTipoParcelamento) = False Then
                    Comando.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
                Else
                    Comando.Parameters("@No_TipoParcelamento").Value = DBNull.Value
                End If
                If IsDBNull(.NoTipoTransacao) = False Then
                    Comando.Parameters("@No_TipoTransacao").Value = .NoTipoTransacao
                Else
                    Comando.Parameters("@No_TipoTransacao").Value = DBNull.Value
                End If
                If .NoTransacao IsNot Nothing Then
                    Comando.Parameters("@No_Transacao").Value = .NoTransacao
                Else
                    Comando.Parameters("@No_Transacao").Value = String.Empty
                End If
                If .NoTransacaoCancelada IsNot Nothing Then
                    Comando.Parameters("@No_TransacaoCancelada").Value = .NoTransacaoCancelada
                Else
                    Comando.Parameters("@No_TransacaoCancelada").Value = String.Empty
                End If
                ' A zero NoTransacaoTEF becomes NULL in the update as well.
                If Not (.NoTransacaoTEF = Nothing) Then
                    Comando.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
                Else
                    Comando.Parameters("@No_TransacaoTEF").Value = DBNull.Value
                End If
                If Not (.NoTransacaoTEFDeCancelamento = Nothing) Then
                    Comando.Parameters("@No_TransacaoTEFDeCancelamento").Value = .NoTransacaoTEFDeCancelamento
                Else
                    Comando.Parameters("@No_TransacaoTEFDeCancelamento").Value = DBNull.Value
                End If
                If IsDBNull(.QtParcelas) = False Then
                    Comando.Parameters("@Qt_Parcelas").Value = .QtParcelas
                Else
                    Comando.Parameters("@Qt_Parcelas").Value = DBNull.Value
                End If
                If IsDBNull(.VlDesconto) = False Then
                    Comando.Parameters("@Vl_Desconto").Value = .VlDesconto
                Else
                    Comando.Parameters("@Vl_Desconto").Value = DBNull.Value
                End If
                If IsDBNull(.VlTransacao) = False Then
                    Comando.Parameters("@Vl_Transacao").Value = .VlTransacao
                Else
                    Comando.Parameters("@Vl_Transacao").Value = DBNull.Value
                End If
                If IsDBNull(.VlTroco) = False Then
                    Comando.Parameters("@Vl_Troco").Value = .VlTroco
                Else
                    Comando.Parameters("@Vl_Troco").Value = DBNull.Value
                End If
                If IsDBNull(.NoBinCartao2) = False Then
                    Comando.Parameters("@No_BinCartao2").Value = .NoBinCartao2
                Else
                    Comando.Parameters("@No_BinCartao2").Value = DBNull.Value
                End If
                If IsDBNull(.NoIdentificacao) = False Then
                    Comando.Parameters("@No_Identificacao").Value = .NoIdentificacao
                Else
                    Comando.Parameters("@No_Identificacao").Value = DBNull.Value
                End If
                If IsDBNull(.NoAndamentoTransacaoTEF) = False Then
                    Comando.Parameters("@No_AndamentoTransacaoTEF").Value = .NoAndamentoTransacaoTEF
                Else
                    Comando.Parameters("@No_AndamentoTransacaoTEF").Value = DBNull.Value
                End If
                ' NmPortador and Ds_Autorizacao write NULL when Nothing, as they do on insert.
                If .NmPortador IsNot Nothing Then
                    Comando.Parameters("@Nm_Portador").Value = .NmPortador
                Else
                    Comando.Parameters("@Nm_Portador").Value = DBNull.Value
                End If
                If .DsAutorizacao IsNot Nothing Then
                    Comando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
                Else
                    Comando.Parameters("@Ds_Autorizacao").Value = DBNull.Value
                End If

                If .CdAbastecimento <> Nothing Then
                    Comando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
                Else
                    Comando.Parameters("@Cd_Abastecimento").Value = DBNull.Value
                End If
                If .DsMensagemOperador IsNot Nothing Then
                    Comando.Parameters("@Ds_MensagemOperador").Value = .DsMensagemOperador
                Else
                    Comando.Parameters("@Ds_MensagemOperador").Value = DBNull.Value
                End If
                If .DsImpressaoVia1 IsNot Nothing Then
                    Comando.Parameters("@Ds_ImpressaoVia1").Value = .DsImpressaoVia1
                Else
                    Comando.Parameters("@Ds_ImpressaoVia1").Value = DBNull.Value
                End If
                If .DsImpressaoVia2 IsNot Nothing Then
                    Comando.Parameters("@Ds_ImpressaoVia2").Value = .DsImpressaoVia2
                Else
                    Comando.Parameters("@Ds_ImpressaoVia2").Value = DBNull.Value
                End If

                If .CdTipoNF <> Nothing Then
                    Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
                Else
                    Comando.Parameters("@Cd_TipoNF").Value = DBNull.Value
                End If

                If .NoNota <> Nothing Then
                    Comando.Parameters("@No_Nota").Value = .NoNota
                Else
                    Comando.Parameters("@No_Nota").Value = DBNull.Value
                End If

                If .CdContaAReceber <> Nothing Then
                    Comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    Comando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
                End If

                ' A zero CdCaixa becomes NULL.
                If .CdCaixa <> Nothing Then
                    Comando.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    Comando.Parameters("@Cd_Caixa").Value = DBNull.Value
                End If

                ' False is kept as bit 0 under the DBNull rule.
                If IsDBNull(.IcPreRecebimento) = False Then
                    Comando.Parameters("@Ic_PreRecebimento").Value = .IcPreRecebimento
                Else
                    Comando.Parameters("@Ic_PreRecebimento").Value = DBNull.Value
                End If

                If IsDBNull(.CdBandeiraSitef) = False Then
                    Comando.Parameters("@Cd_BandeiraSitef").Value = .CdBandeiraSitef
                Else
                    Comando.Parameters("@Cd_BandeiraSitef").Value = DBNull.Value
                End If

            End With
            Try
                ' The affected-row count is discarded, so an update that matches no row ends
                ' without any error.
                Comando.ExecuteNonQuery()
            Catch ex As Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by user code and transaction number. _consultarComandoExcluir declares both
    ''' parameters without values, and they are assigned here right before execution. As with the
    ''' update, a delete that matches no row raises nothing.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) Implements ITransacaoTEFDAL._excluir
        Dim comando As Data.Common.DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoTransacaoTEF)
        With comando
            ' The values are bound as given, so a zero key is sent as 0, not NULL, unlike the
            ' insert and update mapping.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_TransacaoTEF").Value = NoTransacaoTEF
            Try
                comando.ExecuteNonQuery()
            Catch ex As Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region "Funções Extras dos DALs"

    ''' <summary>
    ''' Reports whether a row exists for the key pair. Unlike _obter, both parameters are always
    ''' added, even at zero, so the text from _existeSQLSelect may reference both placeholders.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Boolean Implements ITransacaoTEFDAL._existe

        Dim sql As String
        sql = TransacaoTEFDALSQL._existeSQLSelect(CdPessoaUsuaria, NoTransacaoTEF)
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
        End With

        Try
            ' The scalar is the first column of the first row, converted to String. With no row,
            ' ExecuteScalar gives Nothing, which VB compares equal to String.Empty, so the result
            ' is False. A value such as 1 becomes "1" and gives True.
            Dim Resultado As String = comando.ExecuteScalar
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, Ex), Ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one integer from _consultarSQLSelectIdentificador. This is the value that
    ''' _incluirTransacaoTEF uses as the new NoTransacaoTEF, on the same connection.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITransacaoTEFDAL._consultarIdentificador
        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarSQLSelectIdentificador()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            ' CInt turns Nothing, the result when there is no row, into 0. A value outside the
            ' Integer range raises OverflowException.
            Return CInt(comando.ExecuteScalar)
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns one integer for the key pair. A zero key leaves its parameter out, as in _obter, so
    ''' the text from _obterNoCheckSumSQLSelect must match the keys actually supplied.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Integer Implements ITransacaoTEFDAL._obterNoCheckSum
        Dim sql As String = TransacaoTEFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoTransacaoTEF)

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoTransacaoTEF <> 0 Then
            With comando
                .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
                .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
            End With
        End If

        Try
            ' The scalar query is sent twice. The first run only checks for a NULL column, and the
            ' second run's value is returned, converted to Integer. NULL gives 0. With no row, the
            ' first run returns Nothing, which is not DBNull, so the second run's Nothing also
            ' converts to 0.
            If Not IsDBNull(comando.ExecuteScalar) Then
                Return comando.ExecuteScalar
            Else
                Return 0
            End If
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts a row typed IniciarTransacaoTEF with a newly read number and returns that number.
    ''' The NoTransacaoTEF argument is ByVal and is replaced before use, so its value never reaches
    ''' the database. Origin is fixed to Sitef_Direto, Nm_Bandeira starts as an empty string, and
    ''' the columns not listed are left to _consultarTransacaoTEFSqlInsert.
    ''' </summary>
    Private Function _incluirTransacaoTEF(ByRef BDados As BancoDeDados,
                                          ByVal CdPessoaUsuaria As Integer,
                                          ByVal NoTransacaoTEF As Integer,
                                          ByVal NoAndamentoTransacaoTEF As Integer,
                                          ByVal VlTransacao As Decimal,
                                          ByVal HrTransacaoLocal As DateTime,
                                          ByVal CdAbastecimento As Integer,
                                          ByVal NoRecebimento As Integer,
                                          ByVal CdCaixa As Integer,
                                          ByVal IcPreRecebimento As Boolean) As Integer Implements ITransacaoTEFDAL._incluirTransacaoTEF

        Dim sql As String = TransacaoTEFDALSQL._consultarTransacaoTEFSqlInsert()

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Parameter names here carry underscores, like those from _consultarComandoIncluir, and
        ' each must match a placeholder in _consultarTransacaoTEFSqlInsert.
        With comando
            .Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' The number is read through _consultarIdentificador on the same connection. That must
        ' happen before the parameter value below is set and before the insert runs, since the
        ' insert stores it and the method returns it.
        NoTransacaoTEF = _consultarIdentificador(BDados)
        With comando
            .Parameters.Add("@No_TransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@No_TransacaoTEF").Value = NoTransacaoTEF
        End With

        With comando
            .Parameters.Add("@No_TipoTransacao", Data.SqlDbType.Int)
            ' The transaction type is fixed here, so callers of this method cannot choose it.
            .Parameters("@No_TipoTransacao").Value = Enumerador.TipoTransacaoTEF.IniciarTransacaoTEF
        End With

        With comando
            .Parameters.Add("@No_OrigemTransacao", Data.SqlDbType.Int)
            .Parameters("@No_OrigemTransacao").Value = Enumerador.OrigemTransacaoTEF.Sitef_Direto
        End With

        With comando
            .Parameters.Add("@No_AndamentoTransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@No_AndamentoTransacaoTEF").Value = NoAndamentoTransacaoTEF
        End With


        With comando
            .Parameters.Add("@Vl_Transacao", Data.SqlDbType.Decimal)
            .Parameters("@Vl_Transacao").Value = VlTransacao
        End With


        With comando
            .Parameters.Add("@Hr_TransacaoLocal", Data.SqlDbType.DateTime)
            .Parameters("@Hr_TransacaoLocal").Value = HrTransacaoLocal
        End With

        With comando
            .Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar)
            ' The brand is not known yet, so an empty string is stored, as _incluir does for a
            ' Nothing NmBandeira.
            .Parameters("@Nm_Bandeira").Value = String.Empty
        End With

        With comando
            .Parameters.Add("@Cd_Abastecimento", Data.SqlDbType.Int)

            ' A zero CdAbastecimento, NoRecebimento or CdCaixa is stored as NULL, matching the
            ' default-value rule of _incluir.
            If CdAbastecimento <> Nothing Then
                .Parameters("@Cd_Abastecimento").Value = CdAbastecimento
            Else
                comando.Parameters("@Cd_Abastecimento").Value = DBNull.Value
            End If
        End With

        With comando
            .Parameters.Add("@No_Recebimento", Data.SqlDbType.Int)

            If NoRecebimento <> Nothing Then
                .Parameters("@No_Recebimento").Value = NoRecebimento
            Else
                comando.Parameters("@No_Recebimento").Value = DBNull.Value
            End If
        End With


        With comando
            .Parameters.Add("@Cd_Caixa", Data.SqlDbType.Int)

            If CdCaixa <> Nothing Then
                .Parameters("@Cd_Caixa").Value = CdCaixa
            Else
                comando.Parameters("@Cd_Caixa").Value = DBNull.Value
            End If
        End With

        With comando
            .Parameters.Add("@Ic_PreRecebimento", Data.SqlDbType.Int)

            ' IcPreRecebimento is always bound, so this insert never writes NULL for it.
            .Parameters("@Ic_PreRecebimento").Value = IcPreRecebimento

        End With


        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


        ' This line is reached only when the insert succeeded. On failure the exception leaves
        ' first, and no number is returned.
        Return NoTransacaoTEF

    End Function

    ''' <summary>
    ''' Updates an existing transaction's status, amount, local time and texts. The SQL text comes
    ''' from _consultarTransacaoTEFSqlUpDate with NoAndamentoTransacaoTEF as its argument, so the
    ''' text may differ by status value. The nine parameters added here are the same on every call.
    ''' </summary>
    Private Sub _updateTransacaoTEF(ByRef BDados As BancoDeDados,
                                        ByVal CdPessoaUsuaria As Integer,
                                        ByVal NoTransacaoTEF As Integer,
                                        ByVal NoAndamentoTransacaoTEF As Integer,
                                        ByVal VlTransacao As Decimal,
                                        ByVal HrTransacaoLocal As DateTime,
                                        Optional ByVal DsMensagemOperador As String = "",
                                        Optional ByVal DsImpressaoVia1 As String = "",
                                        Optional ByVal DsImpressaoVia2 As String = "") Implements ITransacaoTEFDAL._updateTransacaoTEF


        Dim sql As String = TransacaoTEFDALSQL._consultarTransacaoTEFSqlUpDate(NoAndamentoTransacaoTEF)

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)


        ' These names have no underscore, unlike the insert parameters, and only the three Ds ones
        ' below keep it. Each name must match the placeholder spelled in
        ' _consultarTransacaoTEFSqlUpDate.
        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
        End With

        With comando
            .Parameters.Add("@NoOrigemTransacao", Data.SqlDbType.Int)
            ' Origin is forced to Sitef_Direto, the same value _incluirTransacaoTEF writes.
            .Parameters("@NoOrigemTransacao").Value = Enumerador.OrigemTransacaoTEF.Sitef_Direto
        End With

        With comando
            .Parameters.Add("@NoAndamentoTransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@NoAndamentoTransacaoTEF").Value = NoAndamentoTransacaoTEF
        End With

        With comando
            .Parameters.Add("@VlTransacao", Data.SqlDbType.Decimal)
            .Parameters("@VlTransacao").Value = VlTransacao
        End With

        With comando
            .Parameters.Add("@HrTransacaoLocal", Data.SqlDbType.DateTime)
            .Parameters("@HrTransacaoLocal").Value = HrTransacaoLocal
        End With

        With comando
            .Parameters.Add("@Ds_MensagemOperador", Data.SqlDbType.VarChar)

            ' An empty or Nothing text is sent as NULL, including the "" default of an omitted
            ' argument, since VB compares Nothing equal to String.Empty. Example: a call with only
            ' the first six arguments sends all three Ds parameters as NULL.
            If DsMensagemOperador <> String.Empty Then
                .Parameters("@Ds_MensagemOperador").Value = DsMensagemOperador
            Else
                comando.Parameters("@Ds_MensagemOperador").Value = DBNull.Value
            End If

        End With

        With comando
            .Parameters.Add("@Ds_ImpressaoVia1", Data.SqlDbType.VarChar)
            ' Print copy 1 follows the same empty-to-NULL rule.
            If DsImpressaoVia1 <> String.Empty Then
                .Parameters("@Ds_ImpressaoVia1").Value = DsImpressaoVia1
            Else
                comando.Parameters("@Ds_ImpressaoVia1").Value = DBNull.Value
            End If

        End With

        With comando
            .Parameters.Add("@Ds_ImpressaoVia2", Data.SqlDbType.VarChar)

            ' Print copy 2 follows the same empty-to-NULL rule.
            If DsImpressaoVia2 <> String.Empty Then
                .Parameters("@Ds_ImpressaoVia2").Value = DsImpressaoVia2
            Else
                comando.Parameters("@Ds_ImpressaoVia2").Value = DBNull.Value
            End If

        End With


        Try
            ' No affected-row check is made, so a transaction number with no row passes without
            ' error.
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the fixed statement from _cancelarTransacaoInicialComBaseNaTransacaoDeCancelamentoSQL
    ''' with seven values taken from a cancellation transaction. All seven are always bound, zeros
    ''' included, and only NmRede can become NULL. How the initial row is found from these values is
    ''' decided entirely by that SQL text.
    ''' </summary>
    Private Sub _cancelarTransacaoInicialComBaseNaTransacaoDeCancelamento(ByRef BDados As BancoDeDados,
                                                                                    ByVal CdPessoaUsuaria As Integer,
                                                                                    ByVal NoTransacaoTEF As Integer,
                                                                                    ByVal NoTransacaoCancelada As Integer,
                                                                                    ByVal NmRede As String,
                                                                                    ByVal NoBinCartao As Integer,
                                                                                    ByVal VlTransacao As Decimal,
                                                                                    ByVal DtTransacao As DateTime) _
                                                                                Implements ITransacaoTEFDAL._cancelarTransacaoInicialComBaseNaTransacaoDeCancelamento

        Dim sql As String = TransacaoTEFDALSQL._cancelarTransacaoInicialComBaseNaTransacaoDeCancelamentoSQL()

        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)


        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@NoTransacaoTEF", Data.SqlDbType.Int)
            .Parameters("@NoTransacaoTEF").Value = NoTransacaoTEF
        End With

        With comando
            .Parameters.Add("@NoTransacaoCancelada", Data.SqlDbType.Int)
            .Parameters("@NoTransacaoCancelada").Value = NoTransacaoCancelada
        End With

        With comando
            .Parameters.Add("@NmRede", Data.SqlDbType.VarChar)
            ' An empty NmRede is still sent as an empty string. Only Nothing becomes NULL, unlike
            ' the String.Empty test in _updateTransacaoTEF.
            If NmRede IsNot Nothing Then
                .Parameters("@NmRede").Value = NmRede
            Else
                .Parameters("@NmRede").Value = DBNull.Value
            End If
        End With

        With comando
            .Parameters.Add("@NoBinCartao", Data.SqlDbType.Int)
            .Parameters("@NoBinCartao").Value = NoBinCartao
        End With

        With comando
            .Parameters.Add("@VlTransacao", Data.SqlDbType.Decimal)
            .Parameters("@VlTransacao").Value = VlTransacao
        End With

        With comando
            .Parameters.Add("@DtTransacao", Data.SqlDbType.DateTime)
            .Parameters("@DtTransacao").Value = DtTransacao
        End With

        ' A SqlException from this statement comes back wrapped like every other call in this
        ' class.
        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Runs _oberRecebimentoTEFSeExistirSQL for a user code, invoice type and invoice number, and
    ''' returns the open reader. It may hold no rows, and the caller must close it. All three values
    ''' are bound even when zero.
    ''' </summary>
    Private Function _oberRecebimentoTEFSeExistir(ByRef BDados As BancoDeDados,
                                                  ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdTpoNF As Integer,
                                                  ByVal NoNota As Integer) As Data.Common.DbDataReader Implements ITransacaoTEFDAL._oberRecebimentoTEFSeExistir

        Dim sql As String
        sql = TransacaoTEFDALSQL._oberRecebimentoTEFSeExistirSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)


        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdTipoNF", Data.SqlDbType.Int)
            ' The argument spelled CdTpoNF feeds the parameter @CdTipoNF.
            .Parameters("@CdTipoNF").Value = CdTpoNF
        End With

        With comando
            .Parameters.Add("@NoNota", Data.SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Return comando.ExecuteReader
        Catch Ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, Ex), Ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the first column of the first row of
    ''' _errosTransacaoPreRecebimentoTefNaoVinculadoNfceSQL as a String. The result is Nothing when
    ''' the query yields no row. Both codes are always bound.
    ''' </summary>
    Private Function _errosTransacaoPreRecebimentoTefNaoVinculadoNfce(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal CdCaixa As Integer) As String Implements ITransacaoTEFDAL._errosTransacaoPreRecebimentoTefNaoVinculadoNfce

        Dim sql As String
        sql = TransacaoTEFDALSQL._errosTransacaoPreRecebimentoTefNaoVinculadoNfceSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)


        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdCaixa", Data.SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' The Object from ExecuteScalar is converted to String only as the function returns,
            ' so a numeric result comes back as its text form.
            Return comando.ExecuteScalar
        Catch Ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, Ex), Ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Takes no parameters. The whole update, including which rows qualify, lives in
    ''' _AtualiazarTransacoesPenteParaNegadaComMasDeDoisDiasSQL, and the number of changed rows is
    ''' not reported.
    ''' </summary>
    Private Sub _AtualiazarTransacoesPenteParaNegadaComMasDeDoisDias(ByRef BDados As BancoDeDados) Implements ITransacaoTEFDAL._AtualiazarTransacoesPenteParaNegadaComMasDeDoisDias
        Dim sql As String
        sql = TransacaoTEFDALSQL._AtualiazarTransacoesPenteParaNegadaComMasDeDoisDiasSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _desvincularRecebimentoSQL with the user code and receipt number. Both are always
    ''' bound, so a zero NoRecebimento is sent as 0, not NULL.
    ''' </summary>
    Private Sub _desvincularRecebimento(ByRef BDados As BancoDeDados,
                                               ByVal CdPessoaUsuaria As Integer,
                                               ByVal NoRecebimento As Integer) Implements ITransacaoTEFDAL._desvincularRecebimento

        Dim sql As String
        sql = TransacaoTEFDALSQL._desvincularRecebimentoSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@NoRecebimento", Data.SqlDbType.Int)
            .Parameters("@NoRecebimento").Value = NoRecebimento
        End With


        Try
            ' As with the other non-queries, touching no rows is not an error.
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Tells whether the query from _verificarSeAbastecimentoJaEstaEmUmaTransacaoSQL returns a
    ''' non-empty first value for the user code and CdAbastecimento. Both are bound even when zero.
    ''' </summary>
    Private Function _verificarSeAbastecimentoJaEstaEmUmaTransacao(ByRef BDados As BancoDeDados,
                                                                  ByVal CdPessoaUsuaria As Integer,
                                                                  ByVal CdAbastecimento As Integer) As Boolean Implements ITransacaoTEFDAL._verificarSeAbastecimentoJaEstaEmUmaTransacao
        Dim sql As String
        sql = TransacaoTEFDALSQL._verificarSeAbastecimentoJaEstaEmUmaTransacaoSQL()
        Dim comando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdAbastecimento", Data.SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        Try
            Dim Resultado = comando.ExecuteScalar
            ' CStr turns Nothing, the no-row result, into a value equal to String.Empty, which
            ' gives False. Any non-empty first column gives True. A NULL first column arrives as
            ' DBNull, which CStr cannot convert, so it raises InvalidCastException.
            If CStr(Resultado) <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, Ex), Ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Funções Privadas dos DALs"

    ''' <summary>
    ''' Creates the insert command with every column parameter declared and none valued; _incluir
    ''' fills them all before execution. The third argument is Size and the fourth a source column
    ''' name, which only a DataAdapter would read. SqlClient matches parameters by name, so the
    ''' order here does not affect the statement.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarSQLInsert()
        Dim comando As SqlClient.SqlCommand
        comando = New SqlClient.SqlCommand(sql, conexao)
        ' For fixed-length types such as Int, Bit and DateTime, SqlClient ignores the Size
        ' argument, so these 10s and 20s do not limit anything.
        comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Transacao", Data.SqlDbType.DateTime, 20, "Dt_Transacao")
        comando.Parameters.Add("@Hr_TransacaoHost", Data.SqlDbType.DateTime, 20, "Hr_TransacaoHost")
        comando.Parameters.Add("@Hr_TransacaoLocal", Data.SqlDbType.DateTime, 20, "Hr_TransacaoLocal")
        ' This flag is declared VarChar of 4, so whatever _incluir assigns is sent as text of at
        ' most four characters.
        comando.Parameters.Add("@Ic_ConciliadoComExtratoEletronicoCartao", Data.SqlDbType.VarChar, 4, "Ic_ConciliadoComExtratoEletronicoCartao")
        comando.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' For VarChar, Size is the most SqlClient sends: a 30-character Nm_Bandeira reaches the
        ' server cut to its first 25 characters.
        comando.Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar, 25, "Nm_Bandeira")
        comando.Parameters.Add("@Nm_Rede", Data.SqlDbType.VarChar, 30, "Nm_Rede")
        comando.Parameters.Add("@No_BDFezAtualizacao", Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")
        comando.Parameters.Add("@No_BinCartao", Data.SqlDbType.Int, 10, "No_BinCartao")
        comando.Parameters.Add("@No_OrigemTransacao", Data.SqlDbType.Int, 10, "No_OrigemTransacao")
        comando.Parameters.Add("@No_Recebimento", Data.SqlDbType.Int, 10, "No_Recebimento")
        comando.Parameters.Add("@No_TipoParcelamento", Data.SqlDbType.Int, 10, "No_TipoParcelamento")
        comando.Parameters.Add("@No_TipoTransacao", Data.SqlDbType.Int, 10, "No_TipoTransacao")
        comando.Parameters.Add("@No_Transacao", Data.SqlDbType.VarChar, 12, "No_Transacao")
        comando.Parameters.Add("@No_TransacaoCancelada", Data.SqlDbType.VarChar, 12, "No_TransacaoCancelada")
        comando.Parameters.Add("@No_TransacaoTEF", Data.SqlDbType.Int, 10, "No_TransacaoTEF")
        comando.Parameters.Add("@No_TransacaoTEFDeCancelamento", Data.SqlDbType.Int, 10, "No_TransacaoTEFDeCancelamento")
        comando.Parameters.Add("@Qt_Parcelas", Data.SqlDbType.Int, 10, "Qt_Parcelas")
        ' For Decimal, 15 is not a precision. With Precision and Scale left unset, SqlClient takes
        ' them from each value sent.
        comando.Parameters.Add("@Vl_Desconto", Data.SqlDbType.Decimal, 15, "Vl_Desconto")
        comando.Parameters.Add("@Vl_Transacao", Data.SqlDbType.Decimal, 15, "Vl_Transacao")
        comando.Parameters.Add("@Vl_Troco", Data.SqlDbType.Decimal, 15, "Vl_Troco")
        comando.Parameters.Add("@No_BinCartao2", Data.SqlDbType.Int, 10, "No_BinCartao2")
        comando.Parameters.Add("@No_Identificacao", Data.SqlDbType.Int, 10, "No_Identificacao")
        comando.Parameters.Add("@No_AndamentoTransacaoTEF", Data.SqlDbType.Int, 10, "No_AndamentoTransacaoTEF")
        comando.Parameters.Add("@Nm_Portador", Data.SqlDbType.VarChar, 40, "Nm_Portador")
        comando.Parameters.Add("@Ds_Autorizacao", Data.SqlDbType.VarChar, 30, "Ds_Autorizacao")
        comando.Parameters.Add("@Cd_Abastecimento", Data.SqlDbType.Int, 10, "Cd_Abastecimento")
        comando.Parameters.Add("@Ds_MensagemOperador", Data.SqlDbType.VarChar, 200, "Ds_MensagemOperador")
        ' The two print copies allow 6000 characters each, the largest sizes declared here; longer
        ' receipts are cut at that length.
        comando.Parameters.Add("@Ds_ImpressaoVia1", Data.SqlDbType.VarChar, 6000, "Ds_ImpressaoVia1")
        comando.Parameters.Add("@Ds_ImpressaoVia2", Data.SqlDbType.VarChar, 6000, "Ds_ImpressaoVia2")
        comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", Data.SqlDbType.Int, 10, "No_Nota")
        comando.Parameters.Add("@Cd_ContaAReceber", Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_Caixa", Data.SqlDbType.Int, 10, "Cd_Caixa")
        comando.Parameters.Add("@Ic_PreRecebimento", Data.SqlDbType.Bit, 5, "Ic_PreRecebimento")
        comando.Parameters.Add("@Cd_BandeiraSitef", Data.SqlDbType.Int, 10, "Cd_BandeiraSitef")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same parameters, with the same types and sizes, as _consultarComandoIncluir,
    ''' over the text of _consultarSQLUpdate. The two lists are written out separately, so a size
    ''' changed in one does not reach the other.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarSQLUpdate()
        Dim comando As SqlClient.SqlCommand
        comando = New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Transacao", Data.SqlDbType.DateTime, 20, "Dt_Transacao")
        comando.Parameters.Add("@Hr_TransacaoHost", Data.SqlDbType.DateTime, 20, "Hr_TransacaoHost")
        comando.Parameters.Add("@Hr_TransacaoLocal", Data.SqlDbType.DateTime, 20, "Hr_TransacaoLocal")
        comando.Parameters.Add("@Ic_ConciliadoComExtratoEletronicoCartao", Data.SqlDbType.VarChar, 4, "Ic_ConciliadoComExtratoEletronicoCartao")
        comando.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Bandeira", Data.SqlDbType.VarChar, 25, "Nm_Bandeira")
        comando.Parameters.Add("@Nm_Rede", Data.SqlDbType.VarChar, 30, "Nm_Rede")
        comando.Parameters.Add("@No_BDFezAtualizacao", Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")
        comando.Parameters.Add("@No_BinCartao", Data.SqlDbType.Int, 10, "No_BinCartao")
        comando.Parameters.Add("@No_OrigemTransacao", Data.SqlDbType.Int, 10, "No_OrigemTransacao")
        comando.Parameters.Add("@No_Recebimento", Data.SqlDbType.Int, 10, "No_Recebimento")
        comando.Parameters.Add("@No_TipoParcelamento", Data.SqlDbType.Int, 10, "No_TipoParcelamento")
        comando.Parameters.Add("@No_TipoTransacao", Data.SqlDbType.Int, 10, "No_TipoTransacao")
        comando.Parameters.Add("@No_Transacao", Data.SqlDbType.VarChar, 12, "No_Transacao")
        comando.Parameters.Add("@No_TransacaoCancelada", Data.SqlDbType.VarChar, 12, "No_TransacaoCancelada")
        comando.Parameters.Add("@No_TransacaoTEF", Data.SqlDbType.Int, 10, "No_TransacaoTEF")
        comando.Parameters.Add("@No_TransacaoTEFDeCancelamento", Data.SqlDbType.Int, 10, "No_TransacaoTEFDeCancelamento")
        comando.Parameters.Add("@Qt_Parcelas", Data.SqlDbType.Int, 10, "Qt_Parcelas")
        comando.Parameters.Add("@Vl_Desconto", Data.SqlDbType.Decimal, 15, "Vl_Desconto")
        comando.Parameters.Add("@Vl_Transacao", Data.SqlDbType.Decimal, 15, "Vl_Transacao")
        comando.Parameters.Add("@Vl_Troco", Data.SqlDbType.Decimal, 15, "Vl_Troco")
        comando.Parameters.Add("@No_BinCartao2", Data.SqlDbType.Int, 10, "No_BinCartao2")
        comando.Parameters.Add("@No_Identificacao", Data.SqlDbType.Int, 10, "No_Identificacao")
        comando.Parameters.Add("@No_AndamentoTransacaoTEF", Data.SqlDbType.Int, 10, "No_AndamentoTransacaoTEF")
        comando.Parameters.Add("@Nm_Portador", Data.SqlDbType.VarChar, 40, "Nm_Portador")
        comando.Parameters.Add("@Ds_Autorizacao", Data.SqlDbType.VarChar, 30, "Ds_Autorizacao")
        comando.Parameters.Add("@Cd_Abastecimento", Data.SqlDbType.Int, 10, "Cd_Abastecimento")
        comando.Parameters.Add("@Ds_MensagemOperador", Data.SqlDbType.VarChar, 200, "Ds_MensagemOperador")
        ' As on insert, print texts beyond 6000 characters are cut before they reach the update.
        comando.Parameters.Add("@Ds_ImpressaoVia1", Data.SqlDbType.VarChar, 6000, "Ds_ImpressaoVia1")
        comando.Parameters.Add("@Ds_ImpressaoVia2", Data.SqlDbType.VarChar, 6000, "Ds_ImpressaoVia2")
        comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Nota", Data.SqlDbType.Int, 10, "No_Nota")
        comando.Parameters.Add("@Cd_ContaAReceber", Data.SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_Caixa", Data.SqlDbType.Int, 10, "Cd_Caixa")
        comando.Parameters.Add("@Ic_PreRecebimento", Data.SqlDbType.Bit, 5, "Ic_PreRecebimento")
        comando.Parameters.Add("@Cd_BandeiraSitef", Data.SqlDbType.Int, 10, "Cd_BandeiraSitef")

        Return comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters, unvalued, over the text of _consultarSQLDelete.
    ''' _excluir assigns both values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Data.Common.DbCommand
        Dim sql As String
        sql = TransacaoTEFDALSQL._consultarSQLDelete()
        Dim comando As SqlClient.SqlCommand
        comando = New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_TransacaoTEF", Data.SqlDbType.Int, 10, "No_TransacaoTEF")
        Return comando
    End Function

#End Region

End Class
