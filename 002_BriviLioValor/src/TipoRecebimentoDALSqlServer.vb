' Reads and writes one table of receipt-type settings on SQL Server. Most reads pass their filter
' values both to a SQL builder and to a chain of If blocks that bind only the filters in use, then
' return an open reader or convert one scalar with a VB conversion. Writes split the work in two:
' a private builder declares the parameters of the insert, update, delete or checksum command, and
' the calling method then fills each parameter by name from its arguments or from the business
' object before executing. The only state the calls share is the connection carried by BDados,
' which every command borrows and none closes.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Enumerador


''' <summary>
''' SQL Server implementation of ITipoRecebimentoDAL. The SQL text comes from TipoRecebimentoDALSQL;
''' this class only binds parameters and runs commands on BDados.Conexao. The connection is cast to
''' SqlConnection, so any other connection type throws InvalidCastException. It must already be
''' open, because nothing here opens or closes it. No command here is given a transaction, and
''' SqlClient refuses to run a command without one while its connection has a pending local
''' transaction. Every SqlException is rethrown as ExecuteSqlException, with text built from the
''' command and the exception and the original kept as the inner exception.
''' </summary>
Public Class TipoRecebimentoDALSqlServer
    Implements ITipoRecebimentoDAL

#Region "Implementa Interface"

    ''' <summary>
    ''' Each filter has a "no filter" value: 0 for the codes and numbers, a blank or all-space
    ''' string for the two texts, and -1 for the four flags. For the flags, 0 and 1 are real values
    ''' to match. The same arguments go to _consultarSQLSelect, and each parameter is added here
    ''' under the test the builder must use to reference it. If the two tests drift apart, the SQL
    ''' names an undeclared variable or a parameter goes unused. The string filters must not be
    ''' Nothing, because Trim is called on them. CdTipoRecebimento, NoTipoPagamento and
    ''' NoTipoVencimento are Byte here, so only 1 to 255 can be searched, although they are sent as
    ''' Int.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdAdministradoraFidelidade As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdGrupoTipoRecebimento As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal DsCadastroECF As String = "", Optional ByVal NmTipoRecebimento As String = "", Optional ByVal NoTipoPagamento As Byte = 0, Optional ByVal NoTipoVencimento As Byte = 0, Optional ByVal FlPermitidoTroco As Integer = -1, Optional ByVal FlDisParaSuprimento As Integer = -1, Optional ByVal IcAceitoPOS As Integer = -1, Optional ByVal IcDisponivelNaCobranca As Integer = -1) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._consultar
        ' The builder receives the filter values exactly as passed, so the text filters reach it
        ' untrimmed, even though the binding below tests them with Trim.
        Dim stSQL As String
        ' The SQL text is built before any parameter is bound, and from the same arguments, so the
        ' text and the parameter list are decided by the same values on each call.
        stSQL = TipoRecebimentoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdAdministradoraFidelidade, CdBandeiraCartao, CdGrupoTipoRecebimento, CdTipoRecebimento, DsCadastroECF, NmTipoRecebimento, NoTipoPagamento, NoTipoVencimento, FlPermitidoTroco, FlDisParaSuprimento, IcAceitoPOS, IcDisponivelNaCobranca)
        ' No CommandTimeout is set, so the SqlClient default of 30 seconds applies to this query.
        ' The DirectCast sits outside the Try, so a wrong connection type escapes before the error
        ' handling below.
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' 0 means no filter, so a user code of 0 can never be searched for. Negative codes are not
        ' 0 and are bound: -5 is sent as -5.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                ' Parameters.Add creates the parameter with no value, and the indexer on the next
                ' line finds it again by name, so both spellings must equal the variable name the
                ' SQL text uses.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Same rule as the user code: 0 leaves both the parameter and, by the builder's matching
        ' test, its condition out.
        If CdAdministradoraFidelidade <> 0 Then
            With cmd
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If

        ' A card brand code of 0 cannot be a filter value; any other Integer, including a negative
        ' one, is bound as Int.
        If CdBandeiraCartao <> 0 Then
            With cmd
                .Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
                .Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
            End With
        End If

        ' As with the other codes, a group code of 0 means the caller does not filter by group.
        If CdGrupoTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdGrupoTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdGrupoTipoRecebimento").Value = CdGrupoTipoRecebimento
            End With
        End If

        ' The test runs on the Byte argument, so only values 1 to 255 reach this block. For
        ' example, 200 is bound and sent as Int 200.
        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                ' The Byte argument is widened and sent as Int.
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        ' Trim is used only in the test: "   " counts as no filter, but " ab " is bound with its
        ' spaces. A Nothing argument makes Trim throw NullReferenceException before any query
        ' runs.
        If DsCadastroECF.Trim <> "" Then
            With cmd
                ' No size is given, so SqlClient sizes the VarChar from the string it sends, and a
                ' long filter is sent in full rather than cut.
                .Parameters.Add("@DsCadastroECF", SqlDbType.VarChar)
                .Parameters("@DsCadastroECF").Value = DsCadastroECF
            End With
        End If

        ' The same untrimmed-value rule as for DsCadastroECF applies, and a Nothing argument
        ' likewise throws at Trim.
        If NmTipoRecebimento.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmTipoRecebimento", SqlDbType.VarChar)
                .Parameters("@NmTipoRecebimento").Value = NmTipoRecebimento
            End With
        End If

        ' Because the argument is a Byte, 0 is the only value that turns this filter off, and no
        ' value above 255 can be passed.
        If NoTipoPagamento <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoPagamento", SqlDbType.Int)
                .Parameters("@NoTipoPagamento").Value = NoTipoPagamento
            End With
        End If

        ' Same Byte range and 0-means-any rule as NoTipoPagamento.
        If NoTipoVencimento <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoVencimento", SqlDbType.Int)
                .Parameters("@NoTipoVencimento").Value = NoTipoVencimento
            End With
        End If

        ' -1 is the only value that turns this flag filter off. Any other Integer, such as 2,
        ' passes the test and is bound to the Bit parameter.
        If FlPermitidoTroco <> -1 Then
            With cmd
                ' This parameter name ends in a space. The lookup on the next line must spell it
                ' identically, or the indexer throws IndexOutOfRangeException. The same holds for
                ' @FlDisParaSuprimento below.
                .Parameters.Add("@FlPermitidoTroco ", SqlDbType.Bit)
                .Parameters("@FlPermitidoTroco ").Value = FlPermitidoTroco
            End With
        End If

        ' The same -1 rule applies. The trailing space in the name below must also match the
        ' variable the SQL builder writes.
        If FlDisParaSuprimento <> -1 Then
            With cmd
                .Parameters.Add("@FlDisParaSuprimento ", SqlDbType.Bit)
                .Parameters("@FlDisParaSuprimento ").Value = FlDisParaSuprimento
            End With
        End If

        ' -1 turns the POS filter off, while 0 is a real value to search for.
        If IcAceitoPOS <> -1 Then
            With cmd
                .Parameters.Add("@IcAceitoPOS", SqlDbType.Bit)
                .Parameters("@IcAceitoPOS").Value = IcAceitoPOS
            End With
        End If

        ' As for the other three flags, -1 skips the parameter and 0 or 1 are bound.
        If IcDisponivelNaCobranca <> -1 Then
            With cmd
                .Parameters.Add("@IcDisponivelNaCobranca", SqlDbType.Bit)
                .Parameters("@IcDisponivelNaCobranca").Value = IcDisponivelNaCobranca
            End With
        End If

        ' Only the execution is inside the Try; errors from building the SQL or binding parameters
        ' above leave the method unwrapped.
        Try
            ' The reader is returned open and must be closed by the caller. SqlClient allows only
            ' one open reader per connection unless multiple active result sets are enabled.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            ' The command is passed with every parameter already bound, so the message can show
            ' the values that were actually sent.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            ' Exceptions that are not SqlException, such as the InvalidOperationException
            ' SqlClient raises when the connection is closed or busy, are rethrown without being
            ' wrapped in ExecuteSqlException.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Each key is bound only when non-zero. The same values reach _obterSQLSelect, which has to
    ''' reference a parameter under the same test. The reader is returned open for the caller to
    ''' close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._obter
        ' The two keys arrive ByRef, but nothing here assigns them, so the caller's variables are
        ' left as they were.
        Dim stSQL As String
        ' The builder receives both keys, so it can decide from the same 0 test which conditions
        ' to write.
        stSQL = TipoRecebimentoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoRecebimento)
        ' Like every read here, the command takes the shared connection as it is and runs outside
        ' any transaction.
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' When both keys are 0, no parameter is bound at all, and what the query returns then
        ' depends only on the text the builder wrote for that case.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A type code of 0 is left out rather than sent, matching the rule in _consultar.
        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' Closing the reader does not close the connection, because ExecuteReader is called
            ' without CommandBehavior.CloseConnection.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            ' Non-SQL errors, for example from a closed connection, are rethrown as they are, not
            ' wrapped.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Copies every property of the object onto the insert command built by
    ''' _consultarComandoIncluir; all 48 parameters are set on each call. Codes of 0 become NULL.
    ''' Other properties become NULL only when they hold DBNull.Value, because IsDBNull is False for
    ''' Nothing, False and 0. Each lookup by name throws IndexOutOfRangeException if the builder did
    ''' not add that name. A new column therefore needs a parameter in both builders, a mapping here
    ''' and in _alterar, and a place in the SQL text.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO) Implements ITipoRecebimentoDAL._incluir
        ' A new command, with all its parameters declared and no value set, is built on every
        ' call, so no value can carry over from an earlier insert.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoRecebimentoBO
            ' 0 is the only code value sent as NULL; a negative code is stored as it is.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The same 0-to-NULL rule applies to the loyalty administrator code, so a record with
            ' no administrator keeps NULL in that column.
            If .CdAdministradoraFidelidade <> 0 Then
                cmd.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            Else
                cmd.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdGrupoTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_GrupoTipoRecebimento").Value = .CdGrupoTipoRecebimento
            Else
                cmd.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            ' A type code of 0 is inserted as NULL, so a caller that has not yet given the object
            ' a code inserts a NULL key.
            If .CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            ' Ds_CadastroECF is never sent as NULL: a missing value is stored as two spaces, so
            ' readers of the column see "  " rather than NULL.
            If Not .DsCadastroECF Is Nothing Then
                ' The parameter was declared as VarChar 20, so a longer description is stored cut
                ' to its first 20 characters.
                cmd.Parameters("@Ds_CadastroECF").Value = .DsCadastroECF
            Else
                cmd.Parameters("@Ds_CadastroECF").Value = "  "
            End If
            ' For this and the flags that follow, the object's value is passed unchanged, so False
            ' is stored as 0, not as NULL.
            If Not IsDBNull(.FlAceitarDataAtual) Then
                cmd.Parameters("@Fl_AceitarDataAtual").Value = .FlAceitarDataAtual
            Else
                cmd.Parameters("@Fl_AceitarDataAtual").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDataFutura) Then
                cmd.Parameters("@Fl_AceitarDataFutura").Value = .FlAceitarDataFutura
            Else
                cmd.Parameters("@Fl_AceitarDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDataPassada) Then
                cmd.Parameters("@Fl_AceitarDataPassada").Value = .FlAceitarDataPassada
            Else
                cmd.Parameters("@Fl_AceitarDataPassada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDuplicidade) Then
                cmd.Parameters("@Fl_AceitarDuplicidade").Value = .FlAceitarDuplicidade
            Else
                cmd.Parameters("@Fl_AceitarDuplicidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarValorNegativo) Then
                cmd.Parameters("@Fl_AceitarValorNegativo").Value = .FlAceitarValorNegativo
            Else
                cmd.Parameters("@Fl_AceitarValorNegativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarValorPositivo) Then
                cmd.Parameters("@Fl_AceitarValorPositivo").Value = .FlAceitarValorPositivo
            Else
                cmd.Parameters("@Fl_AceitarValorPositivo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAvisarParaAnotaNumero) Then
                cmd.Parameters("@Fl_AvisarParaAnotaNumero").Value = .FlAvisarParaAnotaNumero
            Else
                cmd.Parameters("@Fl_AvisarParaAnotaNumero").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigAgencia) Then
                cmd.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia
            Else
                cmd.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigBanco) Then
                cmd.Parameters("@Fl_DigBanco").Value = .FlDigBanco
            Else
                cmd.Parameters("@Fl_DigBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigCmc7) Then
                cmd.Parameters("@Fl_DigCmc7").Value = .FlDigCmc7
            Else
                cmd.Parameters("@Fl_DigCmc7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigConta) Then
                cmd.Parameters("@Fl_DigConta").Value = .FlDigConta
            Else
                cmd.Parameters("@Fl_DigConta").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigNumero) Then
                cmd.Parameters("@Fl_DigNumero").Value = .FlDigNumero
            Else
                cmd.Parameters("@Fl_DigNumero").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigOperacao) Then
                cmd.Parameters("@Fl_DigOperacao").Value = .FlDigOperacao
            Else
                cmd.Parameters("@Fl_DigOperacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDisCobranca) Then
                cmd.Parameters("@Fl_DisCobranca").Value = .FlDisCobranca
            Else
                cmd.Parameters("@Fl_DisCobranca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDisParaSuprimento) Then
                cmd.Parameters("@Fl_DisParaSuprimento").Value = .FlDisParaSuprimento
            Else
                cmd.Parameters("@Fl_DisParaSuprimento").Value = Convert.DBNull
            End If
            ' The flags are copied in the builder's order, but because lookup is by name, the
            ' order in which they are set has no effect.
            If Not IsDBNull(.FleCartaFrete) Then
                cmd.Parameters("@Fl_eCartaFrete").Value = .FleCartaFrete
            Else
                cmd.Parameters("@Fl_eCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleCheque) Then
                cmd.Parameters("@Fl_eCheque").Value = .FleCheque
            Else
                cmd.Parameters("@Fl_eCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleChequeTroco) Then
                cmd.Parameters("@Fl_eChequeTroco").Value = .FleChequeTroco
            Else
                cmd.Parameters("@Fl_eChequeTroco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleChequeTrocoRetornado) Then
                cmd.Parameters("@Fl_eChequeTrocoRetornado").Value = .FleChequeTrocoRetornado
            Else
                cmd.Parameters("@Fl_eChequeTrocoRetornado").Value = Convert.DBNull
            End If
            ' Unlike No_TipoPagamento and the other numbers further down, a 0 here is stored as
            ' NULL, not as 0. No_SequenciaColunaRelatorioRecebimentos follows the same rule.
            If .CdModoAutorizacaoRecebimento <> 0 Then
                ' A non-zero mode is sent as Int; a negative mode is also non-zero and is stored
                ' as it is.
                cmd.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = .CdModoAutorizacaoRecebimento
            Else
                cmd.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleTransferenciaBanco) Then
                cmd.Parameters("@Fl_eTransferenciaBanco").Value = .FleTransferenciaBanco
            Else
                cmd.Parameters("@Fl_eTransferenciaBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleValeTrocoCartaFrete) Then
                cmd.Parameters("@Fl_eValeTrocoCartaFrete").Value = .FleValeTrocoCartaFrete
            Else
                cmd.Parameters("@Fl_eValeTrocoCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlPermitidoTroco) Then
                cmd.Parameters("@Fl_PermitidoTroco").Value = .FlPermitidoTroco
            Else
                cmd.Parameters("@Fl_PermitidoTroco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlPermitirTrocoNaVenda) Then
                cmd.Parameters("@Fl_PermitirTrocoNaVenda").Value = .FlPermitirTrocoNaVenda
            Else
                cmd.Parameters("@Fl_PermitirTrocoNaVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSomarNoFaturamento) Then
                cmd.Parameters("@Fl_SomarNoFaturamento").Value = .FlSomarNoFaturamento
            Else
                cmd.Parameters("@Fl_SomarNoFaturamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IceGeradoDeTefOuTecban) Then
                cmd.Parameters("@Ic_eGeradoDeTefOuTecban").Value = .IceGeradoDeTefOuTecban
            Else
                cmd.Parameters("@Ic_eGeradoDeTefOuTecban").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEHaverEmitido) Then
                cmd.Parameters("@Ic_EHaverEmitido").Value = .IcEHaverEmitido
            Else
                cmd.Parameters("@Ic_EHaverEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEHaverRecebido) Then
                cmd.Parameters("@Ic_EHaverRecebido").Value = .IcEHaverRecebido
            Else
                cmd.Parameters("@Ic_EHaverRecebido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEResgateFidelidade) Then
                cmd.Parameters("@Ic_EResgateFidelidade").Value = .IcEResgateFidelidade
            Else
                cmd.Parameters("@Ic_EResgateFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirRecebimentoMesmoValorCompra) Then
                cmd.Parameters("@Ic_ExigirRecebimentoMesmoValorCompra").Value = .IcExigirRecebimentoMesmoValorCompra
            Else
                cmd.Parameters("@Ic_ExigirRecebimentoMesmoValorCompra").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirSomenteUmCombustivelPorCupom) Then
                cmd.Parameters("@Ic_PermitirSomenteUmCombustivelPorCupom").Value = .IcPermitirSomenteUmCombustivelPorCupom
            Else
                cmd.Parameters("@Ic_PermitirSomenteUmCombustivelPorCupom").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL: an empty string is stored as an empty string, and text
            ' longer than 255 characters is cut to 255.
            If Not .NmMensagem Is Nothing Then
                cmd.Parameters("@Nm_Mensagem").Value = .NmMensagem
            Else
                cmd.Parameters("@Nm_Mensagem").Value = Convert.DBNull
            End If
            ' Nothing gives NULL here, unlike Ds_CadastroECF, which never receives NULL. A name
            ' over 40 characters is cut to 40.
            If Not .NmTipoRecebimento Is Nothing Then
                cmd.Parameters("@Nm_TipoRecebimento").Value = .NmTipoRecebimento
            Else
                cmd.Parameters("@Nm_TipoRecebimento").Value = Convert.DBNull
            End If
            ' The checksum is written exactly as the object carries it; nothing in this method
            ' recomputes it.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            ' A sequence of 0 means "no position" and is stored as NULL; any other value,
            ' including a negative one, is stored unchanged.
            If .NoSequenciaColunaRelatorioRecebimentos <> 0 Then
                cmd.Parameters("@No_SequenciaColunaRelatorioRecebimentos").Value = .NoSequenciaColunaRelatorioRecebimentos
            Else
                cmd.Parameters("@No_SequenciaColunaRelatorioRecebimentos").Value = Convert.DBNull
            End If
            ' This number and the ones after it go through IsDBNull rather than a 0 test, so a 0
            ' is written to the table as 0.
            If Not IsDBNull(.NoTipoPagamento) Then
                cmd.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                cmd.Parameters("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                cmd.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                cmd.Parameters("@No_TipoVencimento").Value = Convert.DBNull
            End If
            ' The amount is passed as the object holds it; with no precision or scale declared, a
            ' value such as 1.25 is sent with scale 2.
            If Not IsDBNull(.VlAdmitidoDiferencaValorCompraERecebimento) Then
                cmd.Parameters("@Vl_AdmitidoDiferencaValorCompraERecebimento").Value = .VlAdmitidoDiferencaValorCompraERecebimento
            Else
                cmd.Parameters("@Vl_AdmitidoDiferencaValorCompraERecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoFormaPagamentoNfe) Then
                cmd.Parameters("@No_FormaPagamentoNfe").Value = .NoFormaPagamentoNfe
            Else
                cmd.Parameters("@No_FormaPagamentoNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoIntegracaoRecebimento) Then
                cmd.Parameters("@No_TipoIntegracaoRecebimento").Value = .NoTipoIntegracaoRecebimento
            Else
                cmd.Parameters("@No_TipoIntegracaoRecebimento").Value = Convert.DBNull
            End If
            ' Ic_AceitoPOS is the last of the 48 parameters; once it is set, every parameter of
            ' the insert command has a value.
            If Not IsDBNull(.IcAceitoPOS) Then
                cmd.Parameters("@Ic_AceitoPOS").Value = .IcAceitoPOS
            Else
                cmd.Parameters("@Ic_AceitoPOS").Value = Convert.DBNull
            End If
        End With
        ' Only the execution is guarded; a name missing from the builder throws from a lookup
        ' above, outside the Try, and is not wrapped.
        Try
            ' The count of affected rows returned by ExecuteNonQuery is discarded, so the caller
            ' learns nothing about how many rows were written.
            cmd.ExecuteNonQuery()
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            ' Errors other than SqlException, such as InvalidOperationException from a closed
            ' connection, leave without the ExecuteSqlException wrapper.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same mapping as _incluir, parameter for parameter, against the update command, so
    ''' the two blocks must change together. Every field is sent on every call, so a property left
    ''' at its default is written as that default. A changed record therefore has to be passed in
    ''' full, not only its changed fields.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO) Implements ITipoRecebimentoDAL._alterar
        ' The update builder declares the same 48 names as the insert builder, which lets the copy
        ' below mirror _incluir line for line.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoRecebimentoBO
            ' The key codes follow the same rule as on insert: 0 is sent as NULL, any other value
            ' as it is.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdAdministradoraFidelidade <> 0 Then
                cmd.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            Else
                cmd.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            End If
            If .CdBandeiraCartao <> 0 Then
                cmd.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
            Else
                cmd.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
            End If
            If .CdGrupoTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_GrupoTipoRecebimento").Value = .CdGrupoTipoRecebimento
            Else
                cmd.Parameters("@Cd_GrupoTipoRecebimento").Value = Convert.DBNull
            End If
            ' The type code is sent with the same 0-to-NULL rule; how the update SQL uses it to
            ' find the row is set by _consultarSQLUpdate.
            If .CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            ' As in _incluir, a missing Ds_CadastroECF is stored as two spaces, never NULL.
            If Not .DsCadastroECF Is Nothing Then
                ' As on insert, the VarChar 20 parameter cuts a longer description to 20
                ' characters.
                cmd.Parameters("@Ds_CadastroECF").Value = .DsCadastroECF
            Else
                cmd.Parameters("@Ds_CadastroECF").Value = "  "
            End If
            ' Each flag from here on is written with its current value, so an update that should
            ' keep a flag unchanged must pass the flag's stored value.
            If Not IsDBNull(.FlAceitarDataAtual) Then
                cmd.Parameters("@Fl_AceitarDataAtual").Value = .FlAceitarDataAtual
            Else
                cmd.Parameters("@Fl_AceitarDataAtual").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDataFutura) Then
                cmd.Parameters("@Fl_AceitarDataFutura").Value = .FlAceitarDataFutura
            Else
                cmd.Parameters("@Fl_AceitarDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDataPassada) Then
                cmd.Parameters("@Fl_AceitarDataPassada").Value = .FlAceitarDataPassada
            Else
                cmd.Parameters("@Fl_AceitarDataPassada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarDuplicidade) Then
                cmd.Parameters("@Fl_AceitarDuplicidade").Value = .FlAceitarDuplicidade
            Else
                cmd.Parameters("@Fl_AceitarDuplicidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarValorNegativo) Then
                cmd.Parameters("@Fl_AceitarValorNegativo").Value = .FlAceitarValorNegativo
            Else
                cmd.Parameters("@Fl_AceitarValorNegativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarValorPositivo) Then
                cmd.Parameters("@Fl_AceitarValorPositivo").Value = .FlAceitarValorPositivo
            Else
                cmd.Parameters("@Fl_AceitarValorPositivo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAvisarParaAnotaNumero) Then
                cmd.Parameters("@Fl_AvisarParaAnotaNumero").Value = .FlAvisarParaAnotaNumero
            Else
                cmd.Parameters("@Fl_AvisarParaAnotaNumero").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigAgencia) Then
                cmd.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia
            Else
                cmd.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigBanco) Then
                cmd.Parameters("@Fl_DigBanco").Value = .FlDigBanco
            Else
                cmd.Parameters("@Fl_DigBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigCmc7) Then
                cmd.Parameters("@Fl_DigCmc7").Value = .FlDigCmc7
            Else
                cmd.Parameters("@Fl_DigCmc7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigConta) Then
                cmd.Parameters("@Fl_DigConta").Value = .FlDigConta
            Else
                cmd.Parameters("@Fl_DigConta").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigNumero) Then
                cmd.Parameters("@Fl_DigNumero").Value = .FlDigNumero
            Else
                cmd.Parameters("@Fl_DigNumero").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigOperacao) Then
                cmd.Parameters("@Fl_DigOperacao").Value = .FlDigOperacao
            Else
                cmd.Parameters("@Fl_DigOperacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDisCobranca) Then
                cmd.Parameters("@Fl_DisCobranca").Value = .FlDisCobranca
            Else
                cmd.Parameters("@Fl_DisCobranca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDisParaSuprimento) Then
                cmd.Parameters("@Fl_DisParaSuprimento").Value = .FlDisParaSuprimento
            Else
                cmd.Parameters("@Fl_DisParaSuprimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleCartaFrete) Then
                cmd.Parameters("@Fl_eCartaFrete").Value = .FleCartaFrete
            Else
                cmd.Parameters("@Fl_eCartaFrete").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleCheque) Then
                cmd.Parameters("@Fl_eCheque").Value = .FleCheque
            Else
                cmd.Parameters("@Fl_eCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleChequeTroco) Then
                cmd.Parameters("@Fl_eChequeTroco").Value = .FleChequeTroco
            Else
                cmd.Parameters("@Fl_eChequeTroco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleChequeTrocoRetornado) Then
                cmd.Parameters("@Fl_eChequeTrocoRetornado").Value = .FleChequeTrocoRetornado
            Else
                cmd.Parameters("@Fl_eChequeTrocoRetornado").Value = Convert.DBNull
            End If
            If .CdModoAutorizacaoRecebimento <> 0 Then
                cmd.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = .CdModoAutorizacaoRecebimento
            Else
                cmd.Parameters("@Cd_ModoAutorizacaoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleTransferenciaBanco) Then
                cmd.Parameters("@Fl_eTransferenciaBanco").Value = .FleTransferenciaBanco
            Else
                cmd.Parameters("@Fl_eTransferenciaBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FleValeTrocoCartaFrete) Then
                cmd.Parameters("@Fl_eValeTrocoCartaFrete").Value = .FleValeTrocoCartaFrete
            Else
                cmd.Parameters("@Fl_eValeTrocoCartaFrete").Value = Convert.DBNull
            End If
            ' FlPermitidoTroco is written under "@Fl_PermitidoTroco", with no trailing space; only
            ' the filter in _consultar uses the spaced name.
            If Not IsDBNull(.FlPermitidoTroco) Then
                cmd.Parameters("@Fl_PermitidoTroco").Value = .FlPermitidoTroco
            Else
                cmd.Parameters("@Fl_PermitidoTroco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlPermitirTrocoNaVenda) Then
                cmd.Parameters("@Fl_PermitirTrocoNaVenda").Value = .FlPermitirTrocoNaVenda
            Else
                cmd.Parameters("@Fl_PermitirTrocoNaVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSomarNoFaturamento) Then
                cmd.Parameters("@Fl_SomarNoFaturamento").Value = .FlSomarNoFaturamento
            Else
                cmd.Parameters("@Fl_SomarNoFaturamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IceGeradoDeTefOuTecban) Then
                cmd.Parameters("@Ic_eGeradoDeTefOuTecban").Value = .IceGeradoDeTefOuTecban
            Else
                cmd.Parameters("@Ic_eGeradoDeTefOuTecban").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEHaverEmitido) Then
                cmd.Parameters("@Ic_EHaverEmitido").Value = .IcEHaverEmitido
            Else
                cmd.Parameters("@Ic_EHaverEmitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEHaverRecebido) Then
                cmd.Parameters("@Ic_EHaverRecebido").Value = .IcEHaverRecebido
            Else
                cmd.Parameters("@Ic_EHaverRecebido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcEResgateFidelidade) Then
                cmd.Parameters("@Ic_EResgateFidelidade").Value = .IcEResgateFidelidade
            Else
                cmd.Parameters("@Ic_EResgateFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcExigirRecebimentoMesmoValorCompra) Then
                cmd.Parameters("@Ic_ExigirRecebimentoMesmoValorCompra").Value = .IcExigirRecebimentoMesmoValorCompra
            Else
                cmd.Parameters("@Ic_ExigirRecebimentoMesmoValorCompra").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPermitirSomenteUmCombustivelPorCupom) Then
                cmd.Parameters("@Ic_PermitirSomenteUmCombustivelPorCupom").Value = .IcPermitirSomenteUmCombustivelPorCupom
            Else
                cmd.Parameters("@Ic_PermitirSomenteUmCombustivelPorCupom").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Nothing clears the message to NULL, while an empty string stores an empty string.
            If Not .NmMensagem Is Nothing Then
                cmd.Parameters("@Nm_Mensagem").Value = .NmMensagem
            Else
                cmd.Parameters("@Nm_Mensagem").Value = Convert.DBNull
            End If
            If Not .NmTipoRecebimento Is Nothing Then
                cmd.Parameters("@Nm_TipoRecebimento").Value = .NmTipoRecebimento
            Else
                cmd.Parameters("@Nm_TipoRecebimento").Value = Convert.DBNull
            End If
            ' The stored checksum becomes whatever the object carries; it is not recomputed here.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            ' A sequence of 0 clears the column to NULL on update, just as it does on insert.
            If .NoSequenciaColunaRelatorioRecebimentos <> 0 Then
                cmd.Parameters("@No_SequenciaColunaRelatorioRecebimentos").Value = .NoSequenciaColunaRelatorioRecebimentos
            Else
                cmd.Parameters("@No_SequenciaColunaRelatorioRecebimentos").Value = Convert.DBNull
            End If
            ' A 0 here overwrites the stored type with 0, since only DBNull.Value turns into NULL.
            If Not IsDBNull(.NoTipoPagamento) Then
                cmd.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                cmd.Parameters("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                cmd.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                cmd.Parameters("@No_TipoVencimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlAdmitidoDiferencaValorCompraERecebimento) Then
                cmd.Parameters("@Vl_AdmitidoDiferencaValorCompraERecebimento").Value = .VlAdmitidoDiferencaValorCompraERecebimento
            Else
                cmd.Parameters("@Vl_AdmitidoDiferencaValorCompraERecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoFormaPagamentoNfe) Then
                cmd.Parameters("@No_FormaPagamentoNfe").Value = .NoFormaPagamentoNfe
            Else
                cmd.Parameters("@No_FormaPagamentoNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoIntegracaoRecebimento) Then
                cmd.Parameters("@No_TipoIntegracaoRecebimento").Value = .NoTipoIntegracaoRecebimento
            Else
                cmd.Parameters("@No_TipoIntegracaoRecebimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAceitoPOS) Then
                cmd.Parameters("@Ic_AceitoPOS").Value = .IcAceitoPOS
            Else
                cmd.Parameters("@Ic_AceitoPOS").Value = Convert.DBNull
            End If
        End With

        ' The Try covers only the execution, as in _incluir.
        Try
            ' The affected-row count is discarded, so an update that matches no row ends without
            ' error and the caller cannot tell it from a successful one.
            cmd.ExecuteNonQuery()
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The keys are set without the 0 test used elsewhere, so 0 is sent as 0, not as NULL and not
    ''' as "any".
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) Implements ITipoRecebimentoDAL._excluir
        ' The builder is handed both keys but only declares the parameters; the values come from
        ' the two assignments that follow.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoRecebimento)
        ' With no 0 test, a key of 0 is sent as the value 0 and matches only rows stored with 0,
        ' never NULL rows.
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_TipoRecebimento").Value = CdTipoRecebimento

        Try
            ' The row count is discarded, so deleting a key that no row holds completes silently.
            cmd.ExecuteNonQuery()
        Catch sqlex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the first column of the first row converts to a non-empty string. No row
    ''' gives Nothing, which CStr turns into "", so the result is False. A stored empty string also
    ''' reads as not found.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean Implements ITipoRecebimentoDAL._existe
        Dim stsql As String
        ' The keys go to the builder and, if non-zero, are bound below, as in _obter.
        stsql = TipoRecebimentoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoRecebimento)

        ' The query runs on the shared connection, so an open reader from one of the read methods
        ' on that connection blocks it unless multiple active result sets are enabled.
        Dim cmd As New SqlCommand(stsql, DirectCast(BDados.Conexao, SqlConnection))

        ' Both keys 0 leaves the command with no parameters, and the result then rests on the
        ' builder's text for that case.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            Dim chave As String
            ' CStr turns a number into its text, so a scalar of 7 becomes "7". A NULL in the first
            ' column gives DBNull, which CStr rejects with InvalidCastException, passed on
            ' unwrapped by the generic Catch.
            chave = CStr(cmd.ExecuteScalar)
            ' Any non-empty text counts: a scalar of 0 becomes "0" and gives True, so the value
            ' itself is never inspected.
            If chave <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' CType turns an empty result (Nothing) into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoRecebimentoDAL._consultarIdentificador
        ' The SQL takes no arguments and no parameters are bound.
        Dim stsql As String = TipoRecebimentoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(stsql, DirectCast(BDados.Conexao, SqlConnection))

        Try
            ' CType accepts other numeric types, such as a Long of 42, which gives 42; a value
            ' outside the Integer range throws OverflowException, and DBNull throws
            ' InvalidCastException, both rethrown unwrapped.
            Return CType(cmd.ExecuteScalar, Integer)
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' ExecuteScalar runs twice, once for the NULL test and once for the value, so the query
    ''' reaches the server twice. Both NULL and no row give 0. NULL gives 0 through the first
    ''' branch; no row gives 0 because CType turns Nothing into 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Integer Implements ITipoRecebimentoDAL._obterNoCheckSum
        Dim stSQL As String
        ' The keys reach the builder and, below, the parameter list under the same 0 test used by
        ' the other reads.
        stSQL = TipoRecebimentoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoRecebimento)
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A key of 0 is not bound, as in _obter.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' This first execution is used only for the NULL test; its value is thrown away.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0

            Else
                ' The returned value comes from the second execution, so if the row changes
                ' between the two, the result reflects the later read. A NULL seen only by this
                ' second run makes CType throw InvalidCastException.
                Return CType(cmd.ExecuteScalar, Integer)

            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Only the two key properties are read; the rest of the object is ignored. A key of 0 is sent
    ''' as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO) Implements ITipoRecebimentoDAL._atualizarCheckSumDeRegistroPAF
        ' The builder supplies both key parameters without values; the block below must set each
        ' before execution.
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With TipoRecebimentoBO
            ' A key of 0 is sent as NULL rather than left out, because the parameter is always
            ' declared and must receive a value.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count is discarded, so a key that matches nothing goes unreported.
            cmd.ExecuteNonQuery()
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the table checksum command with no parameters and no values to set, and discards the
    ''' count of affected rows; errors are wrapped as in the other writes.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoRecebimentoDAL._atualizarCheckSumDeTabelaPAF
        ' The builder returns a fresh command each call, bound to the same shared connection.
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' cmd.ExecuteScalar = 0 compares an Object with an Integer, which compiles only with Option
    ''' Strict Off. The result is True only when the scalar equals 0; any other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoRecebimentoDAL._validarCheckSumDeTabelaPAF
        Dim stSQL As String
        ' The SQL text takes no arguments, and no parameter is added to the command.
        stSQL = TipoRecebimentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' retorno is set to True only inside the If, so every path that does not match 0 returns
        ' False.
        Dim retorno As Boolean = False
        Try
            ' The comparison is late-bound: a scalar of 3 gives False, while no row returns
            ' Nothing, which compares equal to 0 and so gives True.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other reads, both parameters are always declared, and a key of 0 is sent as NULL
    ''' rather than left out. retorno starts as False, so any non-zero scalar gives False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoBO As TipoRecebimentoBO) As Boolean Implements ITipoRecebimentoDAL._validarCheckSumDeRegistroPAF
        Dim stSQL As String
        stSQL = TipoRecebimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))
        ' Both parameters are declared with a source column that matters only to a data adapter;
        ' the values are set directly below.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")

        With TipoRecebimentoBO
            ' 0 is sent as NULL here, whereas the reads that test for 0 omit the parameter
            ' instead.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
        End With
        ' A Boolean declared without a value starts as False, so only a matching scalar changes
        ' it.
        Dim retorno As Boolean

        Try
            ' As in the table check, the comparison is late-bound, so no row gives Nothing, which
            ' equals 0 and gives True.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If
            Return retorno
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' NoOrigemRecebimento reaches only the SQL builder and is never bound as a parameter, so it
    ''' can change only the SQL text. The two codes are bound only when non-zero.
    ''' </summary>
    Private Function _verificarQtTipoDeRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, ByVal NoOrigemRecebimento As OrigemRecebimento) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._verificarQtTipoDeRecebimento
        Dim stSQL As String
        ' NoOrigemRecebimento is an enum of type OrigemRecebimento and reaches the SQL only
        ' through the text the builder writes.
        stSQL = TipoRecebimentoDALSQL._verificarQtTipoDeRecebimentoSQL(CdPessoaUsuaria, CdTipoVenda, NoOrigemRecebimento)
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A user code of 0 is left out rather than sent, as in the other filtered reads.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A sale type of 0 means the parameter is not added; the builder must then leave out its
        ' condition as well.
        If CdTipoVenda <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            ' The reader is bound to the shared connection; another command on it fails until the
            ' reader is closed, unless multiple active result sets are enabled.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' DsTipoRecebimento and NoOrigemRecebimento go only to the SQL builder; no parameter is added
    ''' for either of them here. The two codes are bound only when non-zero.
    ''' </summary>
    Private Function _obterTipoRecebimento(ByRef BDados As BancoDeDados, ByVal DsTipoRecebimento As String, ByRef CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, ByVal NoOrigemRecebimento As OrigemRecebimento) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._obterTipoRecebimento
        Dim stSQL As String
        ' The description and the origin are used only to build the SQL text, so the SQL builder
        ' is the only place that decides how they appear in the query.
        stSQL = TipoRecebimentoDALSQL._obterTipoRecebimentoSQL(DsTipoRecebimento, CdPessoaUsuaria, CdTipoVenda, NoOrigemRecebimento)
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' The user code is bound under the same 0 test used throughout.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A sale type of 0 leaves the parameter out, as in _verificarQtTipoDeRecebimento.
        If CdTipoVenda <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            ' Errors from execution are wrapped as for every other read.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Overload taking only the user code: the builder overload with one argument gives the SQL
    ''' text, and the code is bound only when non-zero.
    ''' </summary>
    Private Function _obterTipoRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._obterTipoRecebimento
        Dim stSQL As String
        ' Only the user code reaches the builder, so the text for this overload can vary with
        ' nothing else.
        stSQL = TipoRecebimentoDALSQL._obterTipoRecebimentoSQL(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A user code of 0 leaves the command with no parameters.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' Like the other readers, the result is returned open and is not tied to closing the
            ' connection.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' The code is passed both to the SQL builder and as a parameter. CBool turns an empty result
    ''' (Nothing) into False, so a code with no matching row gives False.
    ''' </summary>
    Public Function _verificarSeTipoRecebimentoEChequeTroco(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean Implements ITipoRecebimentoDAL._verificarSeTipoRecebimentoEChequeTroco
        Dim stSQL As String
        ' Only the type code goes to the builder; the user code is passed to the command as a
        ' parameter alone.
        stSQL = TipoRecebimentoDALSQL._verificarSeTipoRecebimentoEChequeTrocoSQL(CdTipoRecebimento)
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A user code of 0 is left unbound; the builder never sees the user code, so its text
        ' cannot tell whether this parameter will be present.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The type code is both part of the builder call and, if non-zero, a bound parameter.
        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' CBool maps Nothing to False, a bit to its Boolean and any non-zero number, such as
            ' 2, to True; a DBNull scalar makes CBool throw InvalidCastException, which leaves
            ' unwrapped.
            If CBool(cmd.ExecuteScalar) Then
                Return True
            Else
                Return False
            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The SQL text here does not depend on the arguments, yet a key of 0 still leaves its
    ''' parameter out. No row gives False through CBool(Nothing).
    ''' </summary>
    Public Function _verificarSeTipoRecebimentoECartaFrete(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean Implements ITipoRecebimentoDAL._verificarSeTipoRecebimentoECartaFrete
        Dim stSQL As String
        ' The builder takes no arguments, so the SQL text is the same whatever keys are passed.
        stSQL = TipoRecebimentoDALSQL._verificarSeTipoRecebimentoECartaFreteSQL()
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' With fixed SQL text, the user-code parameter is omitted on 0 even though the text does
        ' not change to match.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' The same CBool rules apply: no row gives False, and a non-zero number gives True.
            If CBool(cmd.ExecuteScalar) Then
                Return True
            Else
                Return False
            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' As in _verificarSeTipoRecebimentoECartaFrete: the SQL text is fixed, a 0 key omits its
    ''' parameter, and no row gives False.
    ''' </summary>
    Public Function _verificarSeTipoRecebimentoEHaverRecebido(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean Implements ITipoRecebimentoDAL._verificarSeTipoRecebimentoEHaverRecebido
        Dim stSQL As String
        ' Fixed SQL text, identical on every call.
        stSQL = TipoRecebimentoDALSQL._verificarSeTipoRecebimentoEHaverRecebidoSQL()
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' The user-code parameter is added only for a non-zero code.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' No row gives False through CBool(Nothing), and a DBNull scalar throws
            ' InvalidCastException.
            If CBool(cmd.ExecuteScalar) Then
                Return True
            Else
                Return False
            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' As in _verificarSeTipoRecebimentoECartaFrete: the SQL text is fixed, a 0 key omits its
    ''' parameter, and no row gives False.
    ''' </summary>
    Public Function _verificarSeTipoRecebimentoEHaverEmitido(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As Boolean Implements ITipoRecebimentoDAL._verificarSeTipoRecebimentoEHaverEmitido
        Dim stSQL As String
        ' Fixed SQL text, as in the other flag checks.
        stSQL = TipoRecebimentoDALSQL._verificarSeTipoRecebimentoEHaverEmitidoSQL()
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A user code of 0 leaves the parameter out.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        Try
            ' CBool decides the result; no row yields False.
            If CBool(cmd.ExecuteScalar) Then
                Return True
            Else
                Return False
            End If
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Both parameters are always bound, so 0 is sent as 0 rather than left out. When no row
    ''' matches, CType turns Nothing into 0, so callers cannot tell "no row" from a stored 0.
    ''' </summary>
    Public Function _obterTipoRecebimentoGenericoTEF(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoModoAutorizacaoRecebimento As Integer) As Integer Implements ITipoRecebimentoDAL._obterTipoRecebimentoGenericoTEF
        Dim stSQL As String
        ' The builder is called with no arguments, so the query text is the same on every call.
        stSQL = TipoRecebimentoDALSQL._obterTipoRecebimentoGenericoTEFSQL
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        With cmd
            ' Bound without a 0 test, so a user code of 0 is searched as the value 0.
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            ' The mode is also bound unconditionally, so 0 is looked up as a real mode value.
            .Parameters.Add("@NoModoAutorizacaoRecebimento", SqlDbType.Int)
            .Parameters("@NoModoAutorizacaoRecebimento").Value = NoModoAutorizacaoRecebimento
        End With

        Try
            ' CType turns a Long or other numeric scalar into Integer, throws OverflowException
            ' beyond the Integer range, and throws InvalidCastException for DBNull.
            Return CType(cmd.ExecuteScalar, Integer)

        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The SQL text is fixed, and a user or till code of 0 leaves its parameter out. The reader is
    ''' returned open for the caller to close.
    ''' </summary>
    Private Function _consultarTipoRecebimentoComSangriaPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader Implements ITipoRecebimentoDAL._consultarTipoRecebimentoComSangriaPendente
        Dim stSQL As String
        ' The builder takes no arguments, so the text is fixed.
        stSQL = TipoRecebimentoDALSQL._consultarTipoRecebimentoComSangriaPendenteSQL()
        Dim cmd As New SqlCommand(stSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' A user code of 0 is not bound; the fixed text does not change to match.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A till code of 0 is left out in the same way.
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        Try
            ' The reader stays open, holding the shared connection until the caller closes it.
            Return cmd.ExecuteReader
        Catch sqlex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlex), sqlex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region
#Region "Implementações auxiliares"

    ''' <summary>
    ''' Builds the insert command with one parameter per column, in the order of the list below.
    ''' SqlClient binds by name, so the order does not matter, but the names must match the insert
    ''' SQL and the lookups in _incluir. The fourth argument is the source column, which matters
    ''' only when a data adapter supplies the values; here they are set directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' The insert text comes from the SQL class; every parameter name below must appear in it
        ' as a variable.
        Dim stSQL As String
        stSQL = TipoRecebimentoDALSQL._consultarSQLInsert()
        ' The DbConnection passed in is cast to SqlConnection, so the same type rule as for the
        ' reads applies here.
        Dim cmd As SqlCommand = New SqlCommand(stSQL, DirectCast(conexao, SqlClient.SqlConnection))
        'Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS
        With cmd
            ' Declaring a parameter only adds the name and type; its Value stays unset until
            ' _incluir fills it, and SqlClient rejects a command whose declared parameter has no
            ' value.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
            .Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")
            ' The type code is declared as Int, so _incluir can send it directly or as DBNull.
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            ' VarChar sizes cap what is sent: a longer string is cut without error to 20
            ' characters here, 255 for Nm_Mensagem and 40 for Nm_TipoRecebimento. For example, a
            ' 45-character name is stored as its first 40 characters.
            .Parameters.Add("@Ds_CadastroECF", SqlDbType.VarChar, 20, "Ds_CadastroECF")
            ' For Bit and Int parameters the size argument is ignored and does not limit the
            ' value.
            .Parameters.Add("@Fl_AceitarDataAtual", SqlDbType.Bit, 6, "Fl_AceitarDataAtual")
            .Parameters.Add("@Fl_AceitarDataFutura", SqlDbType.Bit, 6, "Fl_AceitarDataFutura")
            .Parameters.Add("@Fl_AceitarDataPassada", SqlDbType.Bit, 6, "Fl_AceitarDataPassada")
            .Parameters.Add("@Fl_AceitarDuplicidade", SqlDbType.Bit, 6, "Fl_AceitarDuplicidade")
            .Parameters.Add("@Fl_AceitarValorNegativo", SqlDbType.Bit, 6, "Fl_AceitarValorNegativo")
            .Parameters.Add("@Fl_AceitarValorPositivo", SqlDbType.Bit, 6, "Fl_AceitarValorPositivo")
            .Parameters.Add("@Fl_AvisarParaAnotaNumero", SqlDbType.Bit, 6, "Fl_AvisarParaAnotaNumero")
            .Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
            .Parameters.Add("@Fl_DigBanco", SqlDbType.Bit, 6, "Fl_DigBanco")
            .Parameters.Add("@Fl_DigCmc7", SqlDbType.Bit, 6, "Fl_DigCmc7")
            .Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
            .Parameters.Add("@Fl_DigNumero", SqlDbType.Bit, 6, "Fl_DigNumero")
            .Parameters.Add("@Fl_DigOperacao", SqlDbType.Bit, 6, "Fl_DigOperacao")
            .Parameters.Add("@Fl_DisCobranca", SqlDbType.Bit, 6, "Fl_DisCobranca")
            .Parameters.Add("@Fl_DisParaSuprimento", SqlDbType.Bit, 6, "Fl_DisParaSuprimento")
            .Parameters.Add("@Fl_eCartaFrete", SqlDbType.Bit, 6, "Fl_eCartaFrete")
            .Parameters.Add("@Fl_eCheque", SqlDbType.Bit, 6, "Fl_eCheque")
            .Parameters.Add("@Fl_eChequeTroco", SqlDbType.Bit, 6, "Fl_eChequeTroco")
            .Parameters.Add("@Fl_eChequeTrocoRetornado", SqlDbType.Bit, 6, "Fl_eChequeTrocoRetornado")
            .Parameters.Add("@Cd_ModoAutorizacaoRecebimento", SqlDbType.Int, 10, "Cd_ModoAutorizacaoRecebimento")
            .Parameters.Add("@Fl_eTransferenciaBanco", SqlDbType.Bit, 6, "Fl_eTransferenciaBanco")
            .Parameters.Add("@Fl_eValeTrocoCartaFrete", SqlDbType.Bit, 6, "Fl_eValeTrocoCartaFrete")
            .Parameters.Add("@Fl_PermitidoTroco", SqlDbType.Bit, 6, "Fl_PermitidoTroco")
            .Parameters.Add("@Fl_PermitirTrocoNaVenda", SqlDbType.Bit, 6, "Fl_PermitirTrocoNaVenda")
            .Parameters.Add("@Fl_SomarNoFaturamento", SqlDbType.Bit, 6, "Fl_SomarNoFaturamento")
            .Parameters.Add("@Ic_eGeradoDeTefOuTecban", SqlDbType.Bit, 6, "Ic_eGeradoDeTefOuTecban")
            .Parameters.Add("@Ic_EHaverEmitido", SqlDbType.Bit, 6, "Ic_EHaverEmitido")
            .Parameters.Add("@Ic_EHaverRecebido", SqlDbType.Bit, 6, "Ic_EHaverRecebido")
            .Parameters.Add("@Ic_EResgateFidelidade", SqlDbType.Bit, 6, "Ic_EResgateFidelidade")
            .Parameters.Add("@Ic_ExigirRecebimentoMesmoValorCompra", SqlDbType.Bit, 6, "Ic_ExigirRecebimentoMesmoValorCompra")
            .Parameters.Add("@Ic_PermitirSomenteUmCombustivelPorCupom", SqlDbType.Bit, 6, "Ic_PermitirSomenteUmCombustivelPorCupom")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' VarChar 255 caps the message; longer text is cut to 255 characters when sent.
            .Parameters.Add("@Nm_Mensagem", SqlDbType.VarChar, 255, "Nm_Mensagem")
            ' VarChar 40 caps the name, as the earlier note on sizes shows.
            .Parameters.Add("@Nm_TipoRecebimento", SqlDbType.VarChar, 40, "Nm_TipoRecebimento")
            ' The checksum is declared as Int, so the object's value must fit the Integer range.
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_SequenciaColunaRelatorioRecebimentos", SqlDbType.Int, 10, "No_SequenciaColunaRelatorioRecebimentos")
            .Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
            .Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")
            ' Precision and scale are not set, so SqlClient takes them from each value it sends.
            .Parameters.Add("@Vl_AdmitidoDiferencaValorCompraERecebimento", SqlDbType.Decimal, 15, "Vl_AdmitidoDiferencaValorCompraERecebimento")
            .Parameters.Add("@No_FormaPagamentoNfe", SqlDbType.Int, 10, "No_FormaPagamentoNfe")
            .Parameters.Add("@No_TipoIntegracaoRecebimento", SqlDbType.Int, 10, "No_TipoIntegracaoRecebimento")
            .Parameters.Add("@Ic_AceitoPOS", SqlDbType.Bit, 6, "Ic_AceitoPOS")
        End With

        ' The command is returned with all 48 parameters declared and none filled; _incluir must
        ' set every one before it runs.
        Return cmd
    End Function
    ''' <summary>
    ''' Must hold the same 48 parameters, under the same names, as the insert command, because
    ''' _alterar sets each one by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        ' The update text must use every variable the 48 parameters below declare, under the same
        ' names as in the insert.
        Dim stSQL As String
        stSQL = TipoRecebimentoDALSQL._consultarSQLUpdate()
        ' The same SqlConnection cast applies; a non-SQL Server connection throws
        ' InvalidCastException here.
        Dim cmd As SqlCommand = New SqlCommand(stSQL, DirectCast(conexao, SqlClient.SqlConnection))
        With cmd
            ' Kept in step with the insert builder name for name, because _alterar copies the same
            ' values under the same names.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
            .Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
            .Parameters.Add("@Cd_GrupoTipoRecebimento", SqlDbType.Int, 10, "Cd_GrupoTipoRecebimento")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            ' VarChar 20, as on insert, so the description is cut to 20 characters on update as
            ' well.
            .Parameters.Add("@Ds_CadastroECF", SqlDbType.VarChar, 20, "Ds_CadastroECF")
            .Parameters.Add("@Fl_AceitarDataAtual", SqlDbType.Bit, 6, "Fl_AceitarDataAtual")
            .Parameters.Add("@Fl_AceitarDataFutura", SqlDbType.Bit, 6, "Fl_AceitarDataFutura")
            .Parameters.Add("@Fl_AceitarDataPassada", SqlDbType.Bit, 6, "Fl_AceitarDataPassada")
            .Parameters.Add("@Fl_AceitarDuplicidade", SqlDbType.Bit, 6, "Fl_AceitarDuplicidade")
            .Parameters.Add("@Fl_AceitarValorNegativo", SqlDbType.Bit, 6, "Fl_AceitarValorNegativo")
            .Parameters.Add("@Fl_AceitarValorPositivo", SqlDbType.Bit, 6, "Fl_AceitarValorPositivo")
            .Parameters.Add("@Fl_AvisarParaAnotaNumero", SqlDbType.Bit, 6, "Fl_AvisarParaAnotaNumero")
            .Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
            .Parameters.Add("@Fl_DigBanco", SqlDbType.Bit, 6, "Fl_DigBanco")
            .Parameters.Add("@Fl_DigCmc7", SqlDbType.Bit, 6, "Fl_DigCmc7")
            .Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
            .Parameters.Add("@Fl_DigNumero", SqlDbType.Bit, 6, "Fl_DigNumero")
            .Parameters.Add("@Fl_DigOperacao", SqlDbType.Bit, 6, "Fl_DigOperacao")
            .Parameters.Add("@Fl_DisCobranca", SqlDbType.Bit, 6, "Fl_DisCobranca")
            .Parameters.Add("@Fl_DisParaSuprimento", SqlDbType.Bit, 6, "Fl_DisParaSuprimento")
            .Parameters.Add("@Fl_eCartaFrete", SqlDbType.Bit, 6, "Fl_eCartaFrete")
            .Parameters.Add("@Fl_eCheque", SqlDbType.Bit, 6, "Fl_eCheque")
            .Parameters.Add("@Fl_eChequeTroco", SqlDbType.Bit, 6, "Fl_eChequeTroco")
            .Parameters.Add("@Fl_eChequeTrocoRetornado", SqlDbType.Bit, 6, "Fl_eChequeTrocoRetornado")
            .Parameters.Add("@Cd_ModoAutorizacaoRecebimento", SqlDbType.Int, 10, "Cd_ModoAutorizacaoRecebimento")
            .Parameters.Add("@Fl_eTransferenciaBanco", SqlDbType.Bit, 6, "Fl_eTransferenciaBanco")
            .Parameters.Add("@Fl_eValeTrocoCartaFrete", SqlDbType.Bit, 6, "Fl_eValeTrocoCartaFrete")
            .Parameters.Add("@Fl_PermitidoTroco", SqlDbType.Bit, 6, "Fl_PermitidoTroco")
            .Parameters.Add("@Fl_PermitirTrocoNaVenda", SqlDbType.Bit, 6, "Fl_PermitirTrocoNaVenda")
            .Parameters.Add("@Fl_SomarNoFaturamento", SqlDbType.Bit, 6, "Fl_SomarNoFaturamento")
            .Parameters.Add("@Ic_eGeradoDeTefOuTecban", SqlDbType.Bit, 6, "Ic_eGeradoDeTefOuTecban")
            .Parameters.Add("@Ic_EHaverEmitido", SqlDbType.Bit, 6, "Ic_EHaverEmitido")
            .Parameters.Add("@Ic_EHaverRecebido", SqlDbType.Bit, 6, "Ic_EHaverRecebido")
            .Parameters.Add("@Ic_EResgateFidelidade", SqlDbType.Bit, 6, "Ic_EResgateFidelidade")
            .Parameters.Add("@Ic_ExigirRecebimentoMesmoValorCompra", SqlDbType.Bit, 6, "Ic_ExigirRecebimentoMesmoValorCompra")
            .Parameters.Add("@Ic_PermitirSomenteUmCombustivelPorCupom", SqlDbType.Bit, 6, "Ic_PermitirSomenteUmCombustivelPorCupom")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' The 255 and 40 VarChar limits hold on update exactly as on insert.
            .Parameters.Add("@Nm_Mensagem", SqlDbType.VarChar, 255, "Nm_Mensagem")
            .Parameters.Add("@Nm_TipoRecebimento", SqlDbType.VarChar, 40, "Nm_TipoRecebimento")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
            .Parameters.Add("@No_SequenciaColunaRelatorioRecebimentos", SqlDbType.Int, 10, "No_SequenciaColunaRelatorioRecebimentos")
            .Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
            .Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")
            ' Same decimal declaration as on insert, with no precision or scale set.
            .Parameters.Add("@Vl_AdmitidoDiferencaValorCompraERecebimento", SqlDbType.Decimal, 15, "Vl_AdmitidoDiferencaValorCompraERecebimento")
            .Parameters.Add("@No_FormaPagamentoNfe", SqlDbType.Int, 10, "No_FormaPagamentoNfe")
            .Parameters.Add("@No_TipoIntegracaoRecebimento", SqlDbType.Int, 10, "No_TipoIntegracaoRecebimento")
            .Parameters.Add("@Ic_AceitoPOS", SqlDbType.Bit, 6, "Ic_AceitoPOS")
        End With

        ' Returned with no values set; _alterar fills all 48 before executing.
        Return cmd
    End Function
    ''' <summary>
    ''' The two key arguments are not read here; _excluir sets the parameter values after the
    ''' command is built.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As System.Data.Common.DbCommand
        Dim stSQL As String
        ' The delete text must reference @Cd_PessoaUsuaria and @Cd_TipoRecebimento, the only two
        ' names declared here.
        stSQL = TipoRecebimentoDALSQL._consultarSQLDelete()
        Dim cmd As SqlCommand = New SqlCommand(stSQL, DirectCast(conexao, SqlClient.SqlConnection))
        With cmd
            ' Both key parameters are declared as Int; their values come from _excluir.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        End With

        ' The command is returned with both keys declared and unset.
        Return cmd
    End Function
    ''' <summary>
    ''' Declares only the two key parameters, which _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim stSQL As String
        ' The SQL text for updating the record checksum takes no arguments; only the two key
        ' parameters change per call.
        stSQL = TipoRecebimentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(stSQL, DirectCast(conexao, SqlClient.SqlConnection))
        With cmd
            ' Both keys are declared, so _atualizarCheckSumDeRegistroPAF must give each a value,
            ' NULL included.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        End With

        ' The command is returned unfilled.
        Return cmd
    End Function
    ''' <summary>
    ''' The table checksum command takes no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim stSQL As String
        ' The SQL builder takes no arguments.
        stSQL = TipoRecebimentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        ' The command is built and returned in one step, since it needs no parameters.
        Return New SqlCommand(stSQL, DirectCast(conexao, SqlClient.SqlConnection))
    End Function


#End Region


End Class
