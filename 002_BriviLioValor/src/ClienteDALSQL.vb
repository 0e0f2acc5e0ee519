' Builds SQL Server statement text that reads, inserts, updates and deletes client (Cliente) and
' person (Pessoa) rows, hands out new person codes, and keeps the PAF checksum columns. Each
' Shared method fills its own StringBuilder and returns the text, so nothing passes between calls.
' The caller runs the text and binds the @-named parameters in it; the optional arguments only
' decide which WHERE terms, and so which parameters, appear. The joined client reads match Pessoa
' on Cd_Pessoa = Cd_Cliente, so a person row with that code must exist before those reads list the
' client. For unchanged rows, the No_CheckSum from the full client reads equals the value from
' _obterNoCheckSumSQLSelect, so comparing the two shows whether a covered row was edited. After
' any Pessoa change, the record and table checksum updates must run again before the stored PAF
' values validate.
Imports System.Text
Imports BriviLio.Valor.Comum.ClienteC


''' <summary>
''' Has no fields, and every member is a Friend Shared builder that returns new text. Calls
''' therefore share no state and can run in any order.
''' </summary>
Friend Class ClienteDALSQL

    ''' <summary>
    ''' Returns one batch in a transaction: the SELECT reads the next person code, then the UPDATE
    ''' advances the counter. The SELECT runs first, so the returned value is the pre-increment one.
    ''' Swapping the two statements would skip a number on every call.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' AppendLine ends each fragment with Environment.NewLine. SQL Server reads line breaks as
        ' whitespace, so they only separate keywords and the batch runs as a whole.
        Dim sqlString As New StringBuilder
        ' The new code joins the digits of the counter and the digits of Parametro.No_BD, then
        ' reads them as an integer. For example, No_Sequencial 123 and No_BD 7 give '123' + '7' =
        ' '1237', which becomes 1237. If the joined digits exceed 2,147,483,647 the conversion to
        ' integer fails, e.g. counter 214748365 with No_BD 0.
        sqlString.AppendLine("BEGIN TRAN")
        ' Under the default CONCAT_NULL_YIELDS_NULL setting, a NULL No_Sequencial or No_BD makes
        ' the joined string NULL, and the returned No_Sequencial is then NULL rather than a
        ' number. The result is aliased No_Sequencial, so the caller reads the combined code under
        ' the counter column's own name.
        sqlString.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' This is a cross join with no join condition, so the SELECT returns one row for each
        ' Parametro row.
        sqlString.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        ' UPDLOCK with HOLDLOCK keeps the locks from this read until COMMIT TRAN. A second session
        ' running the same batch waits at its SELECT, then reads the advanced counter rather than
        ' the same value.
        sqlString.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        ' Only the 'Cd_Pessoa' counter row is advanced. Other attribute rows in SequenciadorGeral
        ' are left as they are.
        sqlString.AppendLine("UPDATE SequenciadorGeral ")
        sqlString.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sqlString.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        ' The read and the increment commit together here. The code handed to the caller and the
        ' advanced counter become visible to other sessions at the same moment.
        sqlString.AppendLine("COMMIT TRAN")

        ' The text is one multi-statement batch. It runs as a single command, and the only result
        ' set it produces is the SELECT's.
        Return sqlString.ToString
    End Function
    ''' <summary>
    ''' Filters are optional and combined with AND. A zero code or an empty string means no filter
    ''' on that field. With every argument left at its default no WHERE is written, and every client
    ''' of every Cd_PessoaUsuaria is returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NmCliente As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal CdTelefone As String = "") As String

        ' Every optional filter is tested after the whole FROM clause is written, so the
        ' conditions always land at the end of the text, after the last join.
        Dim sqlString As New StringBuilder

        ' Readers find columns by alias. Cliente columns keep their names, the Pessoa name comes
        ' back as Nm_Cliente, and each computed total has its own Vl_ alias.
        sqlString.AppendLine("SELECT ")
        sqlString.AppendLine("       Cliente.Cd_CarCob,")
        sqlString.AppendLine("       Cliente.Cd_Cliente,")
        sqlString.AppendLine("       Cliente.Cd_CondPagCartaFrete,")
        sqlString.AppendLine("       Cliente.Cd_GrupoCliente,")
        sqlString.AppendLine("       Cliente.Cd_Pag,")
        ' Cliente.Cd_PessoaUsuaria is also what the correlated subqueries below compare with. The
        ' coupon, note, freight, receivable, advance and voucher totals therefore count only
        ' records of the same Cd_PessoaUsuaria.
        sqlString.AppendLine("       Cliente.Cd_PessoaUsuaria,")
        sqlString.AppendLine("       Cliente.Ds_EMail,")
        sqlString.AppendLine("       Cliente.Ds_ObservacaoNfFatura,")
        sqlString.AppendLine("       Cliente.Fl_BloqAutCredito,")
        sqlString.AppendLine("       Cliente.Fl_CanCredito,")
        sqlString.AppendLine("       Cliente.Fl_CarCob1,")
        sqlString.AppendLine("       Cliente.Fl_CarCob2,")
        sqlString.AppendLine("       Cliente.Fl_CarCob3,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissao,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissaoPreDatado,")
        sqlString.AppendLine("       Cliente.Fl_ChequeTerceiro,")
        sqlString.AppendLine("       Cliente.Fl_CupomAssinado,")
        sqlString.AppendLine("       Cliente.Fl_DigCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Fl_ProAdmCobranca,")
        sqlString.AppendLine("       Cliente.Fl_SempreConsultarCheque,")
        sqlString.AppendLine("       Cliente.Ic_DestacarIcmsST,")
        sqlString.AppendLine("       Cliente.Ic_ExigirHodometroNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_ExigirRequisicaoNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_MascaraCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoVendaAcertada,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoVale,")
        sqlString.AppendLine("       Cliente.Ic_RestringirVeiculo,")
        sqlString.AppendLine("       Cliente.Ic_Sincronizado,")
        sqlString.AppendLine("       Cliente.Nm_EMailAtualizacao,")
        sqlString.AppendLine("       Cliente.Nm_EMailContasPagar,")
        sqlString.AppendLine("       Cliente.Nm_InfFreAba,")
        sqlString.AppendLine("       Cliente.Nm_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_RefBan1,")
        sqlString.AppendLine("       Cliente.Nm_RefBan2,")
        sqlString.AppendLine("       Cliente.Nm_RefBan3,")
        sqlString.AppendLine("       Cliente.Nm_RefCom1,")
        sqlString.AppendLine("       Cliente.Nm_RefCom2,")
        sqlString.AppendLine("       Cliente.Nm_RefCom3,")
        sqlString.AppendLine("       Cliente.Nm_RefPes1,")
        sqlString.AppendLine("       Cliente.Nm_RefPes2,")
        sqlString.AppendLine("       Cliente.Nm_RefPes3,")
        sqlString.AppendLine("       Cliente.No_ConcederBrinde,")
        sqlString.AppendLine("       Cliente.No_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Cliente.No_ModoRelacionarCupomNfe,")
        sqlString.AppendLine("       Cliente.No_QuandoConsiderarCondEspecialPreco,")
        sqlString.AppendLine("       Cliente.No_RestricaoDeVenda,")
        sqlString.AppendLine("       Cliente.No_SituacaoCredito,")
        sqlString.AppendLine("       Cliente.No_TipoEnvioNF,")
        sqlString.AppendLine("       Cliente.No_TipoPagamento,")
        sqlString.AppendLine("       Cliente.No_TipoPesoCalculoFrete,")
        sqlString.AppendLine("       Cliente.Te_LblCampoExtraCF,")
        sqlString.AppendLine("       Cliente.TL_RefBan1,")
        sqlString.AppendLine("       Cliente.Tl_RefBan2,")
        sqlString.AppendLine("       Cliente.Tl_RefBan3,")
        sqlString.AppendLine("       Cliente.Tl_RefCom1,")
        sqlString.AppendLine("       Cliente.Tl_RefCom2,")
        sqlString.AppendLine("       Cliente.Tl_RefCom3,")
        sqlString.AppendLine("       Cliente.Tl_RefPes1,")
        sqlString.AppendLine("       Cliente.Tl_RefPes2,")
        sqlString.AppendLine("       Cliente.Tl_RefPes3,")
        sqlString.AppendLine("       Cliente.Tx_AcrPag,")
        sqlString.AppendLine("       Cliente.Tx_DesPag,")
        ' Vl_Limite is returned as stored. No total below is subtracted from it in SQL, so any
        ' comparison between the limit and the accumulated amounts happens wherever this row is
        ' read.
        sqlString.AppendLine("       Cliente.Vl_Limite,")
        sqlString.AppendLine("       Cliente.Vl_Salario,")
        sqlString.AppendLine("       Cliente.Ds_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_ApelidoPortalCliente,")
        sqlString.AppendLine("       Cliente.Ic_MostrarLimiteDisponivelNaNfce,")
        sqlString.AppendLine("       Cliente.Ic_GerarBoletoNoFaturamento,")
        ' Codes not listed in these CASE expressions come back as an empty string, not NULL.
        sqlString.AppendLine("       Case No_TipoEnvioNF When 1 Then 'NÃO GERAR' When 11 Then 'GERAR NA VENDA' When 12 Then 'GERAR NA FATURA' Else '' End As Ds_TipoEnvioNF,")
        ' These labels carry a 'CREDITO' prefix, so code 2 gives 'CREDITO LIBERADO'.
        ' _consultarClienteSQL maps the same code to 'LIBERADO'.
        sqlString.AppendLine("       Case No_SituacaoCredito When 1 Then 'CREDITO A DEFINIR' When 2 Then 'CREDITO LIBERADO' When 3 Then 'CREDITO BLOQUEADO' When 4 Then 'CREDITO CANCELADO' When 5 Then 'CREDITO INSOLVENTE' Else '' End As Ds_SituacaoCredito,")
        sqlString.AppendLine("       Case No_RestricaoDeVenda When 0 Then 'NÃO DEFINIDO' When 1 Then 'TODOS DESDE QUE NÃO CONSTE PROIBIÇÃO' When 2 Then 'SOMENTE ITENS COM LIBERAÇÃO' When 3 Then 'ATRAVÉS DE EMPENHO' Else '' End As Ds_RestricaoDeVenda,")
        sqlString.AppendLine("       Case No_LayOutArqImpCartoes When 0 Then 'NENHUM' When 1 Then 'CALU' Else '' End As Ds_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Case No_TipoPesoCalculoFrete When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoCalculoFrete,")
        ' Pessoa.Cd_Pessoa always equals Cliente.Cd_Cliente in this result, because the INNER JOIN
        ' below matches on that equality.
        sqlString.AppendLine("       Pessoa.Cd_Pessoa,")
        ' Nm_Pessoa is renamed Nm_Cliente in the output. The name filter further down still tests
        ' the source column, Pessoa.Nm_Pessoa.
        sqlString.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("       Pessoa.Cd_EpCob,")
        sqlString.AppendLine("       Pessoa.Cd_Ep,")
        sqlString.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlString.AppendLine("       Pessoa.Cd_Telefone,")
        sqlString.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.Dt_FundNasc,")
        sqlString.AppendLine("       Pessoa.Nm_Fantasia,")
        sqlString.AppendLine("       Pessoa.Nm_Filiacao,")
        sqlString.AppendLine("       Pessoa.Fl_IssRetido,")
        sqlString.AppendLine("       Pessoa.No_Imovel,")
        sqlString.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sqlString.AppendLine("       Pessoa.No_ImovelCob,")
        sqlString.AppendLine("       Pessoa.Cd_Bairro,")
        sqlString.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sqlString.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlString.AppendLine("       Pessoa.Cd_BairroCob,")
        sqlString.AppendLine("       Pessoa.Cd_CidadeCob,")
        sqlString.AppendLine("       Pessoa.Cd_UfCob,")
        sqlString.AppendLine("       Pessoa.Cd_UF,")
        sqlString.AppendLine("       Pessoa.Cd_Cidade,")
        sqlString.AppendLine("       Pessoa.Dt_Inclusao,")
        sqlString.AppendLine("       Pessoa.Cd_IMunicipal,")
        sqlString.AppendLine("       Pessoa.Ds_Complemento,")
        sqlString.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        sqlString.AppendLine("       Pessoa.Im_Pessoa,")
        ' Ds_TipoPessoa turns 0 into 'NENHUM', 1 into 'FISICA', 2 into 'JURIDICA' and 3 into
        ' 'PRODUTORRURAL'. A NULL No_TipoPessoa falls to the Else and gives an empty string.
        sqlString.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.No_ChecksumPAF,")
        ' When the group join finds no match, Cliente.Cd_GrupoCliente above still shows the stored
        ' code while Nm_GrupoCliente is empty. A code that points to no group is therefore still
        ' visible.
        sqlString.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sqlString.AppendLine("       UF.Ds_SiglaUF,")
        ' UF is joined twice. The UFCob alias resolves Pessoa.Cd_UFCob, so Ds_SiglaUF and
        ' Ds_SiglaUFCob can differ for the same person.
        sqlString.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sqlString.AppendLine("       Cidade.Nm_Cidade,")
        sqlString.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sqlString.AppendLine("       Bairro.Nm_Bairro,")
        sqlString.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' Cd_TipoLogradouro is taken from the joined table, not from Pessoa. It is NULL when
        ' Pessoa holds a code that TipoLogradouro lacks, even though Pessoa stores a value.
        sqlString.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        sqlString.AppendLine("       TipoLogradouroCob.Cd_TipoLogradouro As Cd_TipoLogradouroCob,")
        ' Issuer cheques are matched by document number (Recebimento.Cd_CgcCpf0 against the
        ' person's Cd_CgcCpf). Only receipt types flagged as cheque count. Receipts are not
        ' filtered by Cd_PessoaUsuaria in this subquery.
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        ' SUM skips NULL Vl_Recebimento values. With no matching receipt, the subquery still
        ' returns one row holding NULL, and the outer IsNull turns it into 0.
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' When Pessoa.Cd_CgcCpf is NULL this equality is never true, so a person without a
        ' document number has an issuer cheque total of 0.
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf0 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        ' Convert(Date, Getdate()) drops the time, so cheques dated today count together with
        ' later-dated ones. Cheques dated before today are left out.
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumuloChequeEmitente,")
        ' Same rule as the issuer total above, but matching the person as third party through
        ' Recebimento.Cd_CgcCpf1.
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        ' A receipt whose Cd_CgcCpf0 and Cd_CgcCpf1 both equal the person's number is counted in
        ' both cheque totals.
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf1 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumulosChequeTerceiro,")
        ' Unbilled sales are open coupons plus NFC-e notes not yet billed. Each side has its own
        ' IsNull. Without them, a client with coupons but no notes would get NULL for the whole
        ' sum instead of the coupon total.
        sqlString.AppendLine("		IsNull((SELECT  Sum(CupomFiscal.Vl_TotalLiquido) AS SomaDeVl_TotalLiquido")
        ' Example: open coupons of 100 and 50 plus one unbilled NFC-e note of 30 give
        ' Vl_AcumulosAFaturar = 180. With the coupons alone it is 150, because the note side adds
        ' 0.
        sqlString.AppendLine("                 FROM   CupomFiscal")
        sqlString.AppendLine("                 WHERE  CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_Cliente= Cliente.Cd_Cliente")
        ' Fl_Fechada is compared with the literal 'N', so a NULL flag or any other value leaves
        ' the coupon out.
        sqlString.AppendLine("                        AND CupomFiscal.Fl_Fechada = 'N'")
        ' Only sale types 10 through 19 count, on both the coupon and the note side. Coupons with
        ' Ic_Excluido set are left out.
        sqlString.AppendLine("                        AND CupomFiscal.Cd_TipoVenda Between 10 And 19")
        ' Ic_Excluido is not wrapped in IsNull, so a coupon with a NULL Ic_Excluido is left out.
        ' On the note side, a NULL Ic_Faturado is kept.
        sqlString.AppendLine("                        AND CupomFiscal.Ic_Excluido = 0),0) + ")
        sqlString.AppendLine("        IsNull((SELECT   Sum(NotaSaida.Vl_TotalLiquido) As SomaNFCe")
        sqlString.AppendLine("                From NotaSaida")
        sqlString.AppendLine("                Where NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        ' Notes reach the client through NotaSaida.Cd_Pessoa. A note where the client is only
        ' Cd_Destinatario is not in this total, although _consultarVinculoCliente counts such
        ' notes.
        sqlString.AppendLine("                         And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                		 And NotaSaida.Cd_TipoNF = 104")
        ' A NULL Ic_Faturado counts as not billed, the same as 0.
        sqlString.AppendLine("                         And IsNull(NotaSaida.Ic_Faturado,0) = 0")
        sqlString.AppendLine("                         And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                         And NotaSaida.Cd_Operacao = 10")
        ' Only notes with Cd_TipoNF 104, Cd_Operacao 10 and No_StatusNFe 0, 1 or 4 count. Other
        ' statuses are left out of the total.
        sqlString.AppendLine("                         And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_AcumulosAFaturar,")
        ' Only freight letters in situation 2 add to this total.
        sqlString.AppendLine("        IsNull((SELECT  Sum(Vl_CartaFrete) As SomaDeVl_CartaFrete")
        sqlString.AppendLine("                FROM    CartaFrete")
        sqlString.AppendLine("                WHERE   Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And Cd_Cliente = Cliente.Cd_Cliente")
        ' Freight letters reach the client through Cd_Cliente and Cd_PessoaUsuaria. Their sum is
        ' its own column and is not added into Vl_AcumulosAFaturar.
        sqlString.AppendLine("                         And No_SituacaoCartaFrete = 2),0) As Vl_AcumulosAFaturarCartaFrete,")
        ' Receivable balances count only in payment situations 1 and 2. Vl_Saldo is summed, not
        ' the original amount.
        sqlString.AppendLine("         IsNull((SELECT  Sum(ContaAReceber.Vl_Saldo) AS SomaDeVl_Saldo")
        sqlString.AppendLine("                 FROM    ContaAReceber")
        sqlString.AppendLine("                 WHERE   ContaAReceber.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         AND ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente")
        ' ContaAReceber reaches the client through its Cd_Pessoa column. This works because the
        ' client code and the person code are the same number.
        sqlString.AppendLine("                         AND ContaAReceber.No_SituacaoPagamento IN (1,2)),0) As Vl_AcumulosFaturados,")
        ' Advances count only while the linked Haver is not liquidated and has no receipt recorded
        ' against it.
        sqlString.AppendLine("         IsNull((SELECT IsNull(Sum(Vl_Haver),0) As Vl_Haver")
        ' The inner IsNull already gives 0 for an empty sum. The outer IsNull keeps the same shape
        ' as the other totals and does not change the value.
        sqlString.AppendLine("                 FROM   Haver")
        ' Haver rows are reached only through AdiantamentoCliente, joined on both Cd_PessoaUsuaria
        ' and Cd_Haver. A Haver with no advance row for this client adds nothing.
        sqlString.AppendLine("                        INNER JOIN AdiantamentoCliente ON AdiantamentoCliente.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sqlString.AppendLine("                                   And AdiantamentoCliente.Cd_Haver = Haver.Cd_Haver")
        sqlString.AppendLine("                WHERE  Haver.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And AdiantamentoCliente.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Haver.Ic_HaverLiquidado = 0")
        sqlString.AppendLine("                       And Haver.No_RecebimentoRecebido IS NULL),0) As Vl_TotalAdiantamento,")
        ' A voucher counts only until it is attached to a receivable. After that its amount is
        ' expected under Vl_AcumulosFaturados instead.
        sqlString.AppendLine("        IsNull((SELECT Sum(Vale.Vl_Vale) As Vl_Vale")
        sqlString.AppendLine("                FROM   Vale")

        sqlString.AppendLine("                WHERE  Vale.Cd_PessoaUsuaria =Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And Vale.Cd_Cliente = Cliente.Cd_Cliente")
        ' Example: vouchers of 40 and 60, with the 60 already attached to a receivable, give
        ' Vl_AcumulosVales = 40.
        sqlString.AppendLine("                       And Cd_ContaAReceber IS NULL),0) As Vl_AcumulosVales,")

        ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM clause below: Cliente,
        ' Pessoa and the lookup tables. It does not cover the computed select-list values, so new
        ' cheques, sales or receivables leave it unchanged. It must stay built over the same FROM
        ' and joins as _obterNoCheckSumSQLSelect, or the two values differ for unchanged data.
        sqlString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Cliente drives the query, so each client row yields one output row as long as each
        ' lookup join matches at most one row per code.
        sqlString.AppendLine("FROM   Cliente")
        ' INNER JOIN: a client is listed only when a Pessoa row exists with Cd_Pessoa equal to
        ' Cd_Cliente. The client code and the person code are the same number.
        sqlString.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        ' LEFT JOINs keep the client when a group, state, city, district or street type is
        ' missing. The joined name columns then come back NULL.
        sqlString.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")

        ' The UF, Cidade, Bairro and TipoLogradouro joins all use Pessoa columns. Each table
        ' appears twice, plain and under a Cob alias, one per address stored on Pessoa.
        sqlString.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlString.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")

        sqlString.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlString.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sqlString.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sqlString.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")

        sqlString.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")


        ' Identificador records whether WHERE is already written. The first active filter gets
        ' WHERE and each later one gets And, so the blocks can be reordered without changing the
        ' result.
        Dim Identificador As Boolean
        ' Because 0 means "no filter", a client whose code is 0 cannot be selected by code.
        If CdCliente <> 0 Then
            ' Identificador starts as False, the Boolean default, so the first active filter in
            ' this chain always writes WHERE.
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' When CdCliente is nonzero the text refers to @CdCliente, and the command must carry
            ' a parameter of that name. When it is zero the name does not appear in the text.
            sqlString.AppendLine("Cliente.Cd_Cliente=@CdCliente")
        End If

        ' A zero CdPessoaUsuaria drops this condition. The same client code can then come back
        ' once for each Cd_PessoaUsuaria that holds it, each row with its own totals.
        If CdPessoaUsuaria <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' In Visual Basic, Nothing = "" is True for strings, so a Nothing argument is treated as
        ' empty and adds no filter.
        If Not CdCgcCpf = String.Empty Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' Cd_CgcCpf is compared for equality, so the caller's value must match the stored text
            ' exactly, including any punctuation kept in the column.
            sqlString.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        ' Example: CdCliente 5, CdPessoaUsuaria 0 and NmCliente 'JO%' write WHERE
        ' Cliente.Cd_Cliente=@CdCliente, then And Pessoa.Nm_Pessoa Like @NmCliente. The
        ' CdPessoaUsuaria and document blocks add nothing.
        If Not NmCliente = String.Empty Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' LIKE is used with the caller's value unchanged. No wildcard is added here, so a
            ' value without '%' matches whole names only.
            sqlString.AppendLine("Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        ' A person whose Cd_Telefone is NULL never matches here. Replace on NULL returns NULL, and
        ' LIKE against NULL is not true.
        If Not CdTelefone = String.Empty Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' Spaces, hyphens and parentheses are removed from the stored phone before LIKE, so
            ' the caller's pattern must be digits only. For example, '(11) 5555-1234' is compared
            ' as '1155551234'.
            sqlString.AppendLine("Replace(Replace(Replace(Replace(Pessoa.Cd_Telefone,'-',''),'(',''),')',''),' ','') Like @CdTelefone")

        End If

        ' The text ends after the last filter with no ORDER BY, so rows come back in whatever
        ' order SQL Server produces.
        Return sqlString.ToString

    End Function

    ''' <summary>
    ''' Same columns, aggregates and joins as _consultarSQLSelect, but filtered only by client code
    ''' and Cd_PessoaUsuaria. A column added to one query is not added to the other. The ByRef
    ''' arguments are only read here, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32) As String

        ' Reading exactly one client needs both codes nonzero. With only CdCliente set, a client
        ' code shared by several Cd_PessoaUsuaria values returns several rows.
        Dim sqlString As New StringBuilder

        ' Column order and aliases follow _consultarSQLSelect, so one reader routine can map rows
        ' from either query.
        sqlString.AppendLine("SELECT ")
        sqlString.AppendLine("       Cliente.Cd_CarCob,")
        sqlString.AppendLine("       Cliente.Cd_Cliente,")
        sqlString.AppendLine("       Cliente.Cd_CondPagCartaFrete,")
        sqlString.AppendLine("       Cliente.Cd_GrupoCliente,")
        sqlString.AppendLine("       Cliente.Cd_Pag,")
        sqlString.AppendLine("       Cliente.Cd_PessoaUsuaria,")
        sqlString.AppendLine("       Cliente.Ds_EMail,")
        sqlString.AppendLine("       Cliente.Ds_ObservacaoNfFatura,")
        sqlString.AppendLine("       Cliente.Fl_BloqAutCredito,")
        sqlString.AppendLine("       Cliente.Fl_CanCredito,")
        sqlString.AppendLine("       Cliente.Fl_CarCob1,")
        sqlString.AppendLine("       Cliente.Fl_CarCob2,")
        sqlString.AppendLine("       Cliente.Fl_CarCob3,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissao,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissaoPreDatado,")
        sqlString.AppendLine("       Cliente.Fl_ChequeTerceiro,")
        sqlString.AppendLine("       Cliente.Fl_CupomAssinado,")
        sqlString.AppendLine("       Cliente.Fl_DigCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Fl_ProAdmCobranca,")
        sqlString.AppendLine("       Cliente.Fl_SempreConsultarCheque,")
        sqlString.AppendLine("       Cliente.Ic_DestacarIcmsST,")
        sqlString.AppendLine("       Cliente.Ic_ExigirHodometroNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_ExigirRequisicaoNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_MascaraCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoVendaAcertada,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoVale,")
        sqlString.AppendLine("       Cliente.Ic_RestringirVeiculo,")
        sqlString.AppendLine("       Cliente.Ic_Sincronizado,")
        sqlString.AppendLine("       Cliente.Nm_EMailAtualizacao,")
        sqlString.AppendLine("       Cliente.Nm_EMailContasPagar,")
        sqlString.AppendLine("       Cliente.Nm_InfFreAba,")
        sqlString.AppendLine("       Cliente.Nm_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_RefBan1,")
        sqlString.AppendLine("       Cliente.Nm_RefBan2,")
        sqlString.AppendLine("       Cliente.Nm_RefBan3,")
        sqlString.AppendLine("       Cliente.Nm_RefCom1,")
        sqlString.AppendLine("       Cliente.Nm_RefCom2,")
        sqlString.AppendLine("       Cliente.Nm_RefCom3,")
        sqlString.AppendLine("       Cliente.Nm_RefPes1,")
        sqlString.AppendLine("       Cliente.Nm_RefPes2,")
        sqlString.AppendLine("       Cliente.Nm_RefPes3,")
        sqlString.AppendLine("       Cliente.No_ConcederBrinde,")
        sqlString.AppendLine("       Cliente.No_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Cliente.No_ModoRelacionarCupomNfe,")
        sqlString.AppendLine("       Cliente.No_QuandoConsiderarCondEspecialPreco,")
        sqlString.AppendLine("       Cliente.No_RestricaoDeVenda,")
        sqlString.AppendLine("       Cliente.No_SituacaoCredito,")
        sqlString.AppendLine("       Cliente.No_TipoEnvioNF,")
        sqlString.AppendLine("       Cliente.No_TipoPagamento,")
        sqlString.AppendLine("       Cliente.No_TipoPesoCalculoFrete,")
        sqlString.AppendLine("       Cliente.Te_LblCampoExtraCF,")
        sqlString.AppendLine("       Cliente.TL_RefBan1,")
        sqlString.AppendLine("       Cliente.Tl_RefBan2,")
        sqlString.AppendLine("       Cliente.Tl_RefBan3,")
        sqlString.AppendLine("       Cliente.Tl_RefCom1,")
        sqlString.AppendLine("       Cliente.Tl_RefCom2,")
        sqlString.AppendLine("       Cliente.Tl_RefCom3,")
        sqlString.AppendLine("       Cliente.Tl_RefPes1,")
        sqlString.AppendLine("       Cliente.Tl_RefPes2,")
        sqlString.AppendLine("       Cliente.Tl_RefPes3,")
        sqlString.AppendLine("       Cliente.Tx_AcrPag,")
        sqlString.AppendLine("       Cliente.Tx_DesPag,")
        sqlString.AppendLine("       Cliente.Vl_Limite,")
        sqlString.AppendLine("       Cliente.Vl_Salario,")
        sqlString.AppendLine("       Cliente.Ds_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_ApelidoPortalCliente,")
        sqlString.AppendLine("       Cliente.Ic_MostrarLimiteDisponivelNaNfce,")
        sqlString.AppendLine("       Cliente.Ic_GerarBoletoNoFaturamento,")
        sqlString.AppendLine("       Case No_TipoEnvioNF When 1 Then 'NÃO GERAR' When 11 Then 'GERAR NA VENDA' When 12 Then 'GERAR NA FATURA' Else '' End As Ds_TipoEnvioNF,")
        sqlString.AppendLine("       Case No_SituacaoCredito When 1 Then 'CREDITO A DEFINIR' When 2 Then 'CREDITO LIBERADO' When 3 Then 'CREDITO BLOQUEADO' When 4 Then 'CREDITO CANCELADO' When 5 Then 'CREDITO INSOLVENTE' Else '' End As Ds_SituacaoCredito,")
        sqlString.AppendLine("       Case No_RestricaoDeVenda When 0 Then 'NÃO DEFINIDO' When 1 Then 'TODOS DESDE QUE NÃO CONSTE PROIBIÇÃO' When 2 Then 'SOMENTE ITENS COM LIBERAÇÃO' When 3 Then 'ATRAVÉS DE EMPENHO' Else '' End As Ds_RestricaoDeVenda,")
        sqlString.AppendLine("       Case No_LayOutArqImpCartoes When 0 Then 'NENHUM' When 1 Then 'CALU' Else '' End As Ds_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Case No_TipoPesoCalculoFrete When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoCalculoFrete,")
        ' As in the other full read, Pessoa.Cd_Pessoa equals the client code because of the INNER
        ' JOIN, and the person name comes back as Nm_Cliente.
        sqlString.AppendLine("       Pessoa.Cd_Pessoa,")
        sqlString.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("       Pessoa.Cd_EpCob,")
        sqlString.AppendLine("       Pessoa.Cd_Ep,")
        sqlString.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlString.AppendLine("       Pessoa.Cd_Telefone,")
        sqlString.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.Dt_FundNasc,")
        sqlString.AppendLine("       Pessoa.Nm_Fantasia,")
        sqlString.AppendLine("       Pessoa.Nm_Filiacao,")
        sqlString.AppendLine("       Pessoa.Fl_IssRetido,")
        sqlString.AppendLine("       Pessoa.No_Imovel,")
        sqlString.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sqlString.AppendLine("       Pessoa.No_ImovelCob,")
        sqlString.AppendLine("       Pessoa.Cd_Bairro,")
        sqlString.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sqlString.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlString.AppendLine("       Pessoa.Cd_BairroCob,")
        sqlString.AppendLine("       Pessoa.Cd_CidadeCob,")
        sqlString.AppendLine("       Pessoa.Cd_UfCob,")
        sqlString.AppendLine("       Pessoa.Cd_UF,")
        sqlString.AppendLine("       Pessoa.Cd_Cidade,")
        sqlString.AppendLine("       Pessoa.Dt_Inclusao,")
        sqlString.AppendLine("       Pessoa.Cd_IMunicipal,")
        sqlString.AppendLine("       Pessoa.Ds_Complemento,")
        sqlString.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        sqlString.AppendLine("       Pessoa.Im_Pessoa,")
        sqlString.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.No_ChecksumPAF,")
        sqlString.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sqlString.AppendLine("       UF.Ds_SiglaUF,")
        sqlString.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sqlString.AppendLine("       Cidade.Nm_Cidade,")
        sqlString.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sqlString.AppendLine("       Bairro.Nm_Bairro,")
        sqlString.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        sqlString.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        sqlString.AppendLine("       TipoLogradouroCob.Cd_TipoLogradouro As Cd_TipoLogradouroCob,")
        ' The totals below use the same filters as _consultarSQLSelect. A rule changed in one
        ' query has to be changed in the other, or the two reads return different amounts for the
        ' same client.
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf0 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumuloChequeEmitente,")
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf1 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumulosChequeTerceiro,")
        ' For the same rows, this total equals Vl_AcumulosAFaturar from _consultarSQLSelect and
        ' Vl_CupomNaoFaturado from _consultarCreditoClienteSQL.
        sqlString.AppendLine("		IsNull((SELECT  Sum(CupomFiscal.Vl_TotalLiquido) AS SomaDeVl_TotalLiquido")
        sqlString.AppendLine("                 FROM   CupomFiscal")
        sqlString.AppendLine("                 WHERE  CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_Cliente= Cliente.Cd_Cliente")
        sqlString.AppendLine("                        AND CupomFiscal.Fl_Fechada = 'N'")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                        AND CupomFiscal.Ic_Excluido = 0),0) + ")
        sqlString.AppendLine("        IsNull((SELECT   Sum(NotaSaida.Vl_TotalLiquido) As SomaNFCe")
        sqlString.AppendLine("                From NotaSaida")
        sqlString.AppendLine("                Where NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                		 And NotaSaida.Cd_TipoNF = 104")
        sqlString.AppendLine("                         And IsNull(NotaSaida.Ic_Faturado,0) = 0")
        sqlString.AppendLine("                         And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                         And NotaSaida.Cd_Operacao = 10")
        sqlString.AppendLine("                         And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_AcumulosAFaturar,")
        sqlString.AppendLine("        IsNull((SELECT  Sum(Vl_CartaFrete) As SomaDeVl_CartaFrete")
        sqlString.AppendLine("                FROM    CartaFrete")
        sqlString.AppendLine("                WHERE   Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                         And No_SituacaoCartaFrete = 2),0) As Vl_AcumulosAFaturarCartaFrete,")
        sqlString.AppendLine("         IsNull((SELECT  Sum(ContaAReceber.Vl_Saldo) AS SomaDeVl_Saldo")
        sqlString.AppendLine("                 FROM    ContaAReceber")
        sqlString.AppendLine("                 WHERE   ContaAReceber.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         AND ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                         AND ContaAReceber.No_SituacaoPagamento IN (1,2)),0) As Vl_AcumulosFaturados,")
        sqlString.AppendLine("         IsNull((SELECT IsNull(Sum(Vl_Haver),0) As Vl_Haver")
        sqlString.AppendLine("                 FROM   Haver")
        sqlString.AppendLine("                        INNER JOIN AdiantamentoCliente ON AdiantamentoCliente.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sqlString.AppendLine("                                   And AdiantamentoCliente.Cd_Haver = Haver.Cd_Haver")
        sqlString.AppendLine("                WHERE  Haver.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And AdiantamentoCliente.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Haver.Ic_HaverLiquidado = 0")
        sqlString.AppendLine("                       And Haver.No_RecebimentoRecebido IS NULL),0) As Vl_TotalAdiantamento,")
        sqlString.AppendLine("        IsNull((SELECT Sum(Vale.Vl_Vale) As Vl_Vale")
        sqlString.AppendLine("                FROM   Vale")
        sqlString.AppendLine("                WHERE  Vale.Cd_PessoaUsuaria =Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And Vale.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Cd_ContaAReceber IS NULL),0) As Vl_AcumulosVales,")
        ' For unchanged rows, this value equals what _obterNoCheckSumSQLSelect returns for the
        ' same two codes, because both are taken over this FROM clause.
        sqlString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlString.AppendLine("FROM   Cliente")
        ' Because of this INNER JOIN, a client with no Pessoa row yields nothing here, while
        ' _existeSQLSelect still finds it.
        sqlString.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")

        sqlString.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlString.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")

        sqlString.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlString.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sqlString.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sqlString.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")

        sqlString.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        ' With both codes 0 no WHERE is written and every client is returned.
        Dim Identificador As Boolean
        ' These blocks match the code filters of _consultarSQLSelect, and Identificador again
        ' chooses between WHERE and And.
        If CdCliente <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' @CdCliente must be bound whenever CdCliente is nonzero. The ByRef arguments still
            ' hold the caller's values after the call, since they are never assigned.
            sqlString.AppendLine("Cliente.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Example: CdCliente 12 with CdPessoaUsuaria 3 gives WHERE Cliente.Cd_Cliente=@CdCliente
        ' And Cliente.Cd_PessoaUsuaria=@CdPessoaUsuaria.
        Return sqlString.ToString

    End Function
    ''' <summary>
    ''' Reads Cliente columns only, with no joins, aggregates or checksum. With both codes 0 every
    ''' client row is returned, so only a call with codes tells whether that client exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32) As String


        ' Only Cliente is read, so the result does not depend on Pessoa or on any lookup table.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("SELECT ")
        ' Cd_PessoaUsuaria comes first here, before Cd_CarCob, unlike the other client reads. A
        ' reader that takes columns by position sees a different order.
        sqlString.AppendLine("       Cliente.Cd_PessoaUsuaria,")
        sqlString.AppendLine("       Cliente.Cd_CarCob,")
        sqlString.AppendLine("       Cliente.Cd_Cliente,")
        sqlString.AppendLine("       Cliente.Cd_CondPagCartaFrete,")
        sqlString.AppendLine("       Cliente.Cd_GrupoCliente,")
        sqlString.AppendLine("       Cliente.Cd_Pag,")
        sqlString.AppendLine("       Cliente.Ds_EMail,")
        sqlString.AppendLine("       Cliente.Ds_ObservacaoNfFatura,")
        sqlString.AppendLine("       Cliente.Fl_BloqAutCredito,")
        sqlString.AppendLine("       Cliente.Fl_CanCredito,")
        sqlString.AppendLine("       Cliente.Fl_CarCob1,")
        sqlString.AppendLine("       Cliente.Fl_CarCob2,")
        sqlString.AppendLine("       Cliente.Fl_CarCob3,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissao,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissaoPreDatado,")
        sqlString.AppendLine("       Cliente.Fl_ChequeTerceiro,")
        sqlString.AppendLine("       Cliente.Fl_CupomAssinado,")
        sqlString.AppendLine("       Cliente.Fl_DigCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Fl_ProAdmCobranca,")
        sqlString.AppendLine("       Cliente.Fl_SempreConsultarCheque,")
        sqlString.AppendLine("       Cliente.Ic_DestacarIcmsST,")
        sqlString.AppendLine("       Cliente.Ic_ExigirHodometroNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_ExigirRequisicaoNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_MascaraCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoVendaAcertada,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoVale,")
        sqlString.AppendLine("       Cliente.Ic_RestringirVeiculo,")
        sqlString.AppendLine("       Cliente.Ic_Sincronizado,")
        sqlString.AppendLine("       Cliente.Nm_EMailAtualizacao,")
        sqlString.AppendLine("       Cliente.Nm_EMailContasPagar,")
        sqlString.AppendLine("       Cliente.Nm_InfFreAba,")
        sqlString.AppendLine("       Cliente.Nm_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_RefBan1,")
        sqlString.AppendLine("       Cliente.Nm_RefBan2,")
        sqlString.AppendLine("       Cliente.Nm_RefBan3,")
        sqlString.AppendLine("       Cliente.Nm_RefCom1,")
        sqlString.AppendLine("       Cliente.Nm_RefCom2,")
        sqlString.AppendLine("       Cliente.Nm_RefCom3,")
        sqlString.AppendLine("       Cliente.Nm_RefPes1,")
        sqlString.AppendLine("       Cliente.Nm_RefPes2,")
        sqlString.AppendLine("       Cliente.Nm_RefPes3,")
        sqlString.AppendLine("       Cliente.No_ConcederBrinde,")
        sqlString.AppendLine("       Cliente.No_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Cliente.No_ModoRelacionarCupomNfe,")
        sqlString.AppendLine("       Cliente.No_QuandoConsiderarCondEspecialPreco,")
        sqlString.AppendLine("       Cliente.No_RestricaoDeVenda,")
        sqlString.AppendLine("       Cliente.No_SituacaoCredito,")
        sqlString.AppendLine("       Cliente.No_TipoEnvioNF,")
        sqlString.AppendLine("       Cliente.No_TipoPagamento,")
        sqlString.AppendLine("       Cliente.No_TipoPesoCalculoFrete,")
        sqlString.AppendLine("       Cliente.Te_LblCampoExtraCF,")
        sqlString.AppendLine("       Cliente.TL_RefBan1,")
        sqlString.AppendLine("       Cliente.Tl_RefBan2,")
        sqlString.AppendLine("       Cliente.Tl_RefBan3,")
        sqlString.AppendLine("       Cliente.Tl_RefCom1,")
        sqlString.AppendLine("       Cliente.Tl_RefCom2,")
        sqlString.AppendLine("       Cliente.Tl_RefCom3,")
        sqlString.AppendLine("       Cliente.Tl_RefPes1,")
        sqlString.AppendLine("       Cliente.Tl_RefPes2,")
        sqlString.AppendLine("       Cliente.Tl_RefPes3,")

        sqlString.AppendLine("       Cliente.Tx_AcrPag,")
        sqlString.AppendLine("       Cliente.Tx_DesPag,")
        sqlString.AppendLine("       Cliente.Vl_Limite,")
        sqlString.AppendLine("       Cliente.Vl_Salario,")
        sqlString.AppendLine("       Cliente.Ds_Observacao,")

        sqlString.AppendLine("       Cliente.Nm_ApelidoPortalCliente,")
        sqlString.AppendLine("       Cliente.Ic_MostrarLimiteDisponivelNaNfce,")
        ' This is the last column and has no trailing comma. A column added after it needs one.
        sqlString.AppendLine("       Cliente.Ic_GerarBoletoNoFaturamento")

        ' No join follows. A client whose Pessoa row was deleted is still reported here, though
        ' the joined reads no longer list it.
        sqlString.AppendLine("FROM   Cliente")

        Dim Identificador As Boolean
        ' As in the other builders, a zero code adds no condition, so checking one client's
        ' existence needs both codes nonzero.
        If CdCliente <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_Cliente=@CdCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Existence is judged by whether any row returns. The text returns Cliente columns, not a
        ' count or a flag.
        Return sqlString.ToString
    End Function


    ''' <summary>
    ''' Returns only the row checksum. The FROM clause and joins repeat those of _consultarSQLSelect
    ''' and _obterSQLSelect exactly. With the rows unchanged, this value equals the No_CheckSum
    ''' those queries returned. Changing a join here, or adding a column to any joined table,
    ''' changes the value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32) As String

        ' Only the checksum column is returned. The read stays light and still gives the same
        ' No_CheckSum as the full client reads for unchanged rows.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("SELECT ")
        ' Any edit to the client, the person, or a joined UF, Cidade, Bairro, TipoLogradouro or
        ' GrupoCliente row changes this value as well.
        sqlString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' This FROM and every join below must stay identical to those of the full client reads. A
        ' different join changes the set of columns the checksum is taken over.
        sqlString.AppendLine("FROM   Cliente")
        sqlString.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")

        sqlString.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlString.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")

        sqlString.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlString.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sqlString.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sqlString.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")

        sqlString.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        Dim Identificador As Boolean
        ' A zero code drops its condition, so with both codes 0 the result holds one checksum per
        ' client row, in no set order.
        If CdCliente <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_Cliente=@CdCliente")
        End If

        ' Example: a row first read with No_CheckSum 7841 and read here again with the same codes
        ' gives 7841 if nothing changed. Any other value means a covered column was edited.
        If CdPessoaUsuaria <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            sqlString.AppendLine("Cliente.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The ByRef codes are only read, as in the other code-filtered builders.
        Return sqlString.ToString

    End Function

    ''' <summary>
    ''' The column list and the VALUES list are paired by position and must keep the same count and
    ''' order. Every placeholder must be bound; with SqlClient a parameter whose Value is Nothing
    ''' counts as not supplied, so NULL columns need DBNull.Value.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Each placeholder carries its column's exact name, such as @Cd_Cliente. The select
        ' builders filter with @CdCliente and @CdPessoaUsuaria instead, so the parameter sets are
        ' not interchangeable.
        Dim sqlString As New StringBuilder
        ' Only Cliente is written. A Pessoa row whose Cd_Pessoa equals the client code comes from
        ' _consultarPessoaSQLInsert, and the joined reads list the client only once both rows
        ' exist.
        sqlString.AppendLine("INSERT INTO Cliente")
        sqlString.AppendLine("           (Cd_CarCob")
        ' Cd_Cliente is written from the parameter and not generated here. The client is listed by
        ' the select queries only when a Pessoa row with the same code exists.
        sqlString.AppendLine("           ,Cd_Cliente")
        sqlString.AppendLine("           ,Cd_CondPagCartaFrete")
        sqlString.AppendLine("           ,Cd_GrupoCliente")
        sqlString.AppendLine("           ,Cd_Pag")
        ' Cd_PessoaUsuaria and Cd_Cliente form the pair that later updates, deletes and filtered
        ' reads use to find this row. The value written here decides which Cd_PessoaUsuaria owns
        ' the client.
        sqlString.AppendLine("           ,Cd_PessoaUsuaria")
        sqlString.AppendLine("           ,Ds_EMail")
        sqlString.AppendLine("           ,Ds_ObservacaoNfFatura")
        sqlString.AppendLine("           ,Fl_BloqAutCredito")
        sqlString.AppendLine("           ,Fl_CanCredito")
        sqlString.AppendLine("           ,Fl_CarCob1")
        sqlString.AppendLine("           ,Fl_CarCob2")
        sqlString.AppendLine("           ,Fl_CarCob3")
        sqlString.AppendLine("           ,Fl_ChequeEmissao")
        sqlString.AppendLine("           ,Fl_ChequeEmissaoPreDatado")
        sqlString.AppendLine("           ,Fl_ChequeTerceiro")
        sqlString.AppendLine("           ,Fl_CupomAssinado")
        sqlString.AppendLine("           ,Fl_DigCampoExtraCF")
        sqlString.AppendLine("           ,Fl_ProAdmCobranca")
        sqlString.AppendLine("           ,Fl_SempreConsultarCheque")
        sqlString.AppendLine("           ,Ic_DestacarIcmsST")
        sqlString.AppendLine("           ,Ic_ExigirHodometroNaVenda")
        sqlString.AppendLine("           ,Ic_ExigirRequisicaoNaVenda")
        sqlString.AppendLine("           ,Ic_MascaraCampoExtraCF")
        sqlString.AppendLine("           ,Ic_PermitidoCartaFrete")
        sqlString.AppendLine("           ,Ic_PermitidoNegociarPrecoCartaFrete")
        sqlString.AppendLine("           ,Ic_PermitidoNegociarPrecoVendaAcertada")
        sqlString.AppendLine("           ,Ic_PermitidoVale")
        sqlString.AppendLine("           ,Ic_RestringirVeiculo")
        ' Ic_Sincronizado is written from its parameter like any other column; the statement gives
        ' it no value of its own.
        sqlString.AppendLine("           ,Ic_Sincronizado")
        sqlString.AppendLine("           ,Nm_EMailAtualizacao")
        sqlString.AppendLine("           ,Nm_EMailContasPagar")
        sqlString.AppendLine("           ,Nm_InfFreAba")
        sqlString.AppendLine("           ,Nm_Observacao")
        sqlString.AppendLine("           ,Nm_RefBan1")
        sqlString.AppendLine("           ,Nm_RefBan2")
        sqlString.AppendLine("           ,Nm_RefBan3")
        sqlString.AppendLine("           ,Nm_RefCom1")
        sqlString.AppendLine("           ,Nm_RefCom2")
        sqlString.AppendLine("           ,Nm_RefCom3")
        sqlString.AppendLine("           ,Nm_RefPes1")
        sqlString.AppendLine("           ,Nm_RefPes2")
        sqlString.AppendLine("           ,Nm_RefPes3")
        sqlString.AppendLine("           ,No_ConcederBrinde")
        sqlString.AppendLine("           ,No_LayOutArqImpCartoes")
        sqlString.AppendLine("           ,No_ModoRelacionarCupomNfe")
        sqlString.AppendLine("           ,No_QuandoConsiderarCondEspecialPreco")
        sqlString.AppendLine("           ,No_RestricaoDeVenda")
        sqlString.AppendLine("           ,No_SituacaoCredito")
        sqlString.AppendLine("           ,No_TipoEnvioNF")
        sqlString.AppendLine("           ,No_TipoPagamento")
        sqlString.AppendLine("           ,No_TipoPesoCalculoFrete")
        sqlString.AppendLine("           ,Te_LblCampoExtraCF")
        sqlString.AppendLine("           ,TL_RefBan1")
        sqlString.AppendLine("           ,Tl_RefBan2")
        sqlString.AppendLine("           ,Tl_RefBan3")
        sqlString.AppendLine("           ,Tl_RefCom1")
        sqlString.AppendLine("           ,Tl_RefCom2")
        sqlString.AppendLine("           ,Tl_RefCom3")
        sqlString.AppendLine("           ,Tl_RefPes1")
        sqlString.AppendLine("           ,Tl_RefPes2")
        sqlString.AppendLine("           ,Tl_RefPes3")
        sqlString.AppendLine("           ,Tx_AcrPag")
        sqlString.AppendLine("           ,Tx_DesPag")
        sqlString.AppendLine("           ,Vl_Limite")
        sqlString.AppendLine("           ,Vl_Salario")
        sqlString.AppendLine("           ,Ds_Observacao")
        sqlString.AppendLine("           ,Nm_ApelidoPortalCliente")
        sqlString.AppendLine("           ,Ic_MostrarLimiteDisponivelNaNfce")
        ' The parenthesis closes the column list. A new column goes before it, with a matching
        ' placeholder in the same position in VALUES.
        sqlString.AppendLine("           ,Ic_GerarBoletoNoFaturamento)")
        sqlString.AppendLine("VALUES")
        ' Placeholders are listed in the same order as the columns above. SQL Server pairs them by
        ' position, not by name.
        sqlString.AppendLine("           (@Cd_CarCob")
        sqlString.AppendLine("           ,@Cd_Cliente")
        sqlString.AppendLine("           ,@Cd_CondPagCartaFrete")
        sqlString.AppendLine("           ,@Cd_GrupoCliente")
        sqlString.AppendLine("           ,@Cd_Pag")
        sqlString.AppendLine("           ,@Cd_PessoaUsuaria")
        sqlString.AppendLine("           ,@Ds_EMail")
        sqlString.AppendLine("           ,@Ds_ObservacaoNfFatura")
        sqlString.AppendLine("           ,@Fl_BloqAutCredito")
        sqlString.AppendLine("           ,@Fl_CanCredito")
        sqlString.AppendLine("           ,@Fl_CarCob1")
        sqlString.AppendLine("           ,@Fl_CarCob2")
        sqlString.AppendLine("           ,@Fl_CarCob3")
        sqlString.AppendLine("           ,@Fl_ChequeEmissao")
        sqlString.AppendLine("           ,@Fl_ChequeEmissaoPreDatado")
        sqlString.AppendLine("           ,@Fl_ChequeTerceiro")
        sqlString.AppendLine("           ,@Fl_CupomAssinado")
        sqlString.AppendLine("           ,@Fl_DigCampoExtraCF")
        sqlString.AppendLine("           ,@Fl_ProAdmCobranca")
        sqlString.AppendLine("           ,@Fl_SempreConsultarCheque")
        sqlString.AppendLine("           ,@Ic_DestacarIcmsST")
        sqlString.AppendLine("           ,@Ic_ExigirHodometroNaVenda")
        sqlString.AppendLine("           ,@Ic_ExigirRequisicaoNaVenda")
        sqlString.AppendLine("           ,@Ic_MascaraCampoExtraCF")
        sqlString.AppendLine("           ,@Ic_PermitidoCartaFrete")
        sqlString.AppendLine("           ,@Ic_PermitidoNegociarPrecoCartaFrete")
        sqlString.AppendLine("           ,@Ic_PermitidoNegociarPrecoVendaAcertada")
        sqlString.AppendLine("           ,@Ic_PermitidoVale")
        sqlString.AppendLine("           ,@Ic_RestringirVeiculo")
        sqlString.AppendLine("           ,@Ic_Sincronizado")
        sqlString.AppendLine("           ,@Nm_EMailAtualizacao")
        sqlString.AppendLine("           ,@Nm_EMailContasPagar")
        sqlString.AppendLine("           ,@Nm_InfFreAba")
        sqlString.AppendLine("           ,@Nm_Observacao")
        sqlString.AppendLine("           ,@Nm_RefBan1")
        sqlString.AppendLine("           ,@Nm_RefBan2")
        sqlString.AppendLine("           ,@Nm_RefBan3")
        sqlString.AppendLine("           ,@Nm_RefCom1")
        sqlString.AppendLine("           ,@Nm_RefCom2")
        sqlString.AppendLine("           ,@Nm_RefCom3")
        sqlString.AppendLine("           ,@Nm_RefPes1")
        sqlString.AppendLine("           ,@Nm_RefPes2")
        sqlString.AppendLine("           ,@Nm_RefPes3")
        sqlString.AppendLine("           ,@No_ConcederBrinde")
        sqlString.AppendLine("           ,@No_LayOutArqImpCartoes")
        sqlString.AppendLine("           ,@No_ModoRelacionarCupomNfe")
        sqlString.AppendLine("           ,@No_QuandoConsiderarCondEspecialPreco")
        sqlString.AppendLine("           ,@No_RestricaoDeVenda")
        sqlString.AppendLine("           ,@No_SituacaoCredito")
        sqlString.AppendLine("           ,@No_TipoEnvioNF")
        sqlString.AppendLine("           ,@No_TipoPagamento")
        sqlString.AppendLine("           ,@No_TipoPesoCalculoFrete")
        sqlString.AppendLine("           ,@Te_LblCampoExtraCF")
        sqlString.AppendLine("           ,@TL_RefBan1")
        sqlString.AppendLine("           ,@Tl_RefBan2")
        sqlString.AppendLine("           ,@Tl_RefBan3")
        sqlString.AppendLine("           ,@Tl_RefCom1")
        sqlString.AppendLine("           ,@Tl_RefCom2")
        sqlString.AppendLine("           ,@Tl_RefCom3")
        sqlString.AppendLine("           ,@Tl_RefPes1")
        sqlString.AppendLine("           ,@Tl_RefPes2")
        sqlString.AppendLine("           ,@Tl_RefPes3")
        sqlString.AppendLine("           ,@Tx_AcrPag")
        sqlString.AppendLine("           ,@Tx_DesPag")
        sqlString.AppendLine("           ,@Vl_Limite")
        sqlString.AppendLine("           ,@Vl_Salario")
        sqlString.AppendLine("           ,@Ds_Observacao")

        sqlString.AppendLine("           ,@Nm_ApelidoPortalCliente")
        sqlString.AppendLine("           ,@Ic_MostrarLimiteDisponivelNaNfce")
        ' No OUTPUT clause or SCOPE_IDENTITY follows, so the statement returns no generated key.
        ' The client code is already known to the caller from @Cd_Cliente.
        sqlString.AppendLine("           ,@Ic_GerarBoletoNoFaturamento)")

        ' Holds a single INSERT with no BEGIN TRAN of its own, unlike the code-allocation batch.
        ' It commits by itself unless the command runs inside a transaction opened by its caller.
        Return sqlString.ToString
    End Function
    ''' <summary>
    ''' Every listed column is overwritten from its parameter, so a value the caller does not fill
    ''' replaces what was stored. Cd_Cliente and Cd_PessoaUsuaria appear only in WHERE and cannot be
    ''' changed by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sqlString As New StringBuilder

        ' Parameters use the same @Column names as _consultarSQLInsert, so one parameter set built
        ' for a client fits both statements.
        sqlString.AppendLine("Update Cliente")
        sqlString.AppendLine("SET    Cd_CarCob = @Cd_CarCob")
        sqlString.AppendLine("      ,Cd_CondPagCartaFrete = @Cd_CondPagCartaFrete")
        sqlString.AppendLine("      ,Cd_GrupoCliente = @Cd_GrupoCliente")
        sqlString.AppendLine("      ,Cd_Pag = @Cd_Pag")
        sqlString.AppendLine("      ,Ds_EMail = @Ds_EMail")
        sqlString.AppendLine("      ,Ds_ObservacaoNfFatura = @Ds_ObservacaoNfFatura")
        sqlString.AppendLine("      ,Fl_BloqAutCredito = @Fl_BloqAutCredito")
        sqlString.AppendLine("      ,Fl_CanCredito = @Fl_CanCredito")
        sqlString.AppendLine("      ,Fl_CarCob1 = @Fl_CarCob1")
        sqlString.AppendLine("      ,Fl_CarCob2 = @Fl_CarCob2")
        sqlString.AppendLine("      ,Fl_CarCob3 = @Fl_CarCob3")
        sqlString.AppendLine("      ,Fl_ChequeEmissao = @Fl_ChequeEmissao")
        sqlString.AppendLine("      ,Fl_ChequeEmissaoPreDatado = @Fl_ChequeEmissaoPreDatado")
        sqlString.AppendLine("      ,Fl_ChequeTerceiro = @Fl_ChequeTerceiro")
        sqlString.AppendLine("      ,Fl_CupomAssinado = @Fl_CupomAssinado")
        sqlString.AppendLine("      ,Fl_DigCampoExtraCF = @Fl_DigCampoExtraCF")
        sqlString.AppendLine("      ,Fl_ProAdmCobranca = @Fl_ProAdmCobranca")
        sqlString.AppendLine("      ,Fl_SempreConsultarCheque = @Fl_SempreConsultarCheque")
        sqlString.AppendLine("      ,Ic_DestacarIcmsST = @Ic_DestacarIcmsST")
        sqlString.AppendLine("      ,Ic_ExigirHodometroNaVenda = @Ic_ExigirHodometroNaVenda")
        sqlString.AppendLine("      ,Ic_ExigirRequisicaoNaVenda = @Ic_ExigirRequisicaoNaVenda")
        sqlString.AppendLine("      ,Ic_MascaraCampoExtraCF = @Ic_MascaraCampoExtraCF")
        sqlString.AppendLine("      ,Ic_PermitidoCartaFrete = @Ic_PermitidoCartaFrete")
        sqlString.AppendLine("      ,Ic_PermitidoNegociarPrecoCartaFrete = @Ic_PermitidoNegociarPrecoCartaFrete")
        sqlString.AppendLine("      ,Ic_PermitidoNegociarPrecoVendaAcertada = @Ic_PermitidoNegociarPrecoVendaAcertada")
        sqlString.AppendLine("      ,Ic_PermitidoVale = @Ic_PermitidoVale")
        sqlString.AppendLine("      ,Ic_RestringirVeiculo = @Ic_RestringirVeiculo")
        ' Ic_Sincronizado is set from the parameter on every update. Passing the stored value
        ' keeps it; any other value replaces it.
        sqlString.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sqlString.AppendLine("      ,Nm_EMailAtualizacao = @Nm_EMailAtualizacao")
        sqlString.AppendLine("      ,Nm_EMailContasPagar = @Nm_EMailContasPagar")
        sqlString.AppendLine("      ,Nm_InfFreAba = @Nm_InfFreAba")
        sqlString.AppendLine("      ,Nm_Observacao = @Nm_Observacao")
        sqlString.AppendLine("      ,Nm_RefBan1 = @Nm_RefBan1")
        sqlString.AppendLine("      ,Nm_RefBan2 = @Nm_RefBan2")
        sqlString.AppendLine("      ,Nm_RefBan3 = @Nm_RefBan3")
        sqlString.AppendLine("      ,Nm_RefCom1 = @Nm_RefCom1")
        sqlString.AppendLine("      ,Nm_RefCom2 = @Nm_RefCom2")
        sqlString.AppendLine("      ,Nm_RefCom3 = @Nm_RefCom3")
        sqlString.AppendLine("      ,Nm_RefPes1 = @Nm_RefPes1")
        sqlString.AppendLine("      ,Nm_RefPes2 = @Nm_RefPes2")
        sqlString.AppendLine("      ,Nm_RefPes3 = @Nm_RefPes3")
        sqlString.AppendLine("      ,No_ConcederBrinde = @No_ConcederBrinde")
        sqlString.AppendLine("      ,No_LayOutArqImpCartoes = @No_LayOutArqImpCartoes")
        sqlString.AppendLine("      ,No_ModoRelacionarCupomNfe = @No_ModoRelacionarCupomNfe")
        sqlString.AppendLine("      ,No_QuandoConsiderarCondEspecialPreco = @No_QuandoConsiderarCondEspecialPreco")
        sqlString.AppendLine("      ,No_RestricaoDeVenda = @No_RestricaoDeVenda")
        sqlString.AppendLine("      ,No_SituacaoCredito = @No_SituacaoCredito")
        sqlString.AppendLine("      ,No_TipoEnvioNF = @No_TipoEnvioNF")
        sqlString.AppendLine("      ,No_TipoPagamento = @No_TipoPagamento")
        sqlString.AppendLine("      ,No_TipoPesoCalculoFrete = @No_TipoPesoCalculoFrete")
        sqlString.AppendLine("      ,Te_LblCampoExtraCF = @Te_LblCampoExtraCF")
        sqlString.AppendLine("      ,TL_RefBan1 = @TL_RefBan1")
        sqlString.AppendLine("      ,Tl_RefBan2 = @Tl_RefBan2")
        sqlString.AppendLine("      ,Tl_RefBan3 = @Tl_RefBan3")
        sqlString.AppendLine("      ,Tl_RefCom1 = @Tl_RefCom1")
        sqlString.AppendLine("      ,Tl_RefCom2 = @Tl_RefCom2")
        sqlString.AppendLine("      ,Tl_RefCom3 = @Tl_RefCom3")
        sqlString.AppendLine("      ,Tl_RefPes1 = @Tl_RefPes1")
        sqlString.AppendLine("      ,Tl_RefPes2 = @Tl_RefPes2")
        sqlString.AppendLine("      ,Tl_RefPes3 = @Tl_RefPes3")
        sqlString.AppendLine("      ,Tx_AcrPag = @Tx_AcrPag")
        sqlString.AppendLine("      ,Tx_DesPag = @Tx_DesPag")
        ' Vl_Limite is written here as well as by _alterarCreditoDoClienteSQL. This full update
        ' always sets it and has no -1 sentinel.
        sqlString.AppendLine("      ,Vl_Limite = @Vl_Limite")
        sqlString.AppendLine("      ,Vl_Salario = @Vl_Salario")
        sqlString.AppendLine("      ,Ds_Observacao =@Ds_Observacao")

        sqlString.AppendLine("      ,Nm_ApelidoPortalCliente =@Nm_ApelidoPortalCliente")
        sqlString.AppendLine("      ,Ic_MostrarLimiteDisponivelNaNfce =@Ic_MostrarLimiteDisponivelNaNfce")
        sqlString.AppendLine("      ,Ic_GerarBoletoNoFaturamento =@Ic_GerarBoletoNoFaturamento")
        ' Both keys are required; the same client code under another Cd_PessoaUsuaria is not
        ' touched.
        sqlString.AppendLine("WHERE  Cd_Cliente = @Cd_Cliente")
        ' When no row matches the pair, the statement affects zero rows and raises no error, so a
        ' missing client shows only in the affected-row count.
        sqlString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        ' The text holds a single UPDATE and no SELECT, so nothing is read back after it runs.
        Return sqlString.ToString

    End Function
    ''' <summary>
    ''' Returns the counts of notes and receivables that reference the client; a nonzero value means
    ''' other records point to it. Notes count when the client is either the person or the
    ''' recipient. If the client does not exist, no row is returned rather than a row of zeros.
    ''' </summary>
    Friend Shared Function _consultarVinculoCliente() As String
        ' Both counts come back as columns of one row for the matching client.
        Dim sqlString As New StringBuilder

        ' Count(1) returns 0 when nothing matches, so each IsNull keeps the value at 0 rather than
        ' changing it.
        sqlString.AppendLine("Select IsNull((SELECT Count(1)")
        sqlString.AppendLine("       From NotaSaida")
        sqlString.AppendLine("       Where Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        ' The parentheses keep the Or inside the Cd_PessoaUsuaria condition. Without them, notes
        ' of any Cd_PessoaUsuaria naming the client as Cd_Destinatario would be counted.
        sqlString.AppendLine("              And (Cd_Pessoa = Cliente.Cd_Cliente")
        ' A note where the client is both Cd_Pessoa and Cd_Destinatario is counted once, because
        ' Count counts rows.
        sqlString.AppendLine("       	           Or Cd_Destinatario = Cliente.Cd_Cliente)),0) As QtNotaSaida,")
        sqlString.AppendLine("       IsNull((SELECT Count(1)")
        sqlString.AppendLine("            From ContaAReceber")
        sqlString.AppendLine("               Where Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        ' Receivables are counted here in every payment situation, while the full client reads
        ' total only situations 1 and 2.
        sqlString.AppendLine("                      And Cd_Pessoa = Cliente.Cd_Cliente),0) As QtContaAReceber")
        sqlString.AppendLine("From Cliente")
        ' @CdPessoaUsuaria and @CdCliente must both be bound; this statement has no optional
        ' filters.
        sqlString.AppendLine("Where Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlString.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")

        ' A client with no notes and no receivables returns one row of two zeros, which is
        ' different from getting no row at all.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Removes only the Cliente row. The matching Pessoa row stays until _consultarPessoaSQLDelete
    ''' is run.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ' @Cd_Cliente and @Cd_PessoaUsuaria use the underscore names of the insert and update, not
        ' the names of the select filters.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("DELETE ")
        sqlString.AppendLine("From Cliente")
        ' This statement does not look at NotaSaida or ContaAReceber. _consultarVinculoCliente
        ' gives those counts so they can be checked before the delete runs.
        sqlString.AppendLine("Where Cd_Cliente = @Cd_Cliente")
        ' When the same client code exists under another Cd_PessoaUsuaria, only the row of the
        ' given one is removed.
        sqlString.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sqlString.ToString
    End Function

    Friend Shared Function SelectCarCobDoclienteSQL()
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("Select Cd_CarCob")
        sqlString.AppendLine("From   Cliente")
        ' The parameter must be added under the name @CdFuncionario even though it is compared
        ' with Cd_Cliente. No Cd_PessoaUsuaria condition is written, so one row returns for each
        ' Cd_PessoaUsuaria holding that client code.
        sqlString.AppendLine("Where   Cd_Cliente =@CdFuncionario")

        ' The result has one column and no joins, so a client is found here even without a Pessoa
        ' row.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Pessoa is LEFT JOINed here, but the Cd_CgcCpf filter drops rows without a person anyway.
    ''' With an empty document number no WHERE is written, and every client is returned, including
    ''' those without a Pessoa row. Im_Pessoa is not selected here.
    ''' </summary>
    Friend Shared Function _obterClientePeloCdCgcCpfSQL(ByVal CdCgcCpf As String) As String
        ' Apart from the Pessoa join type and the single document filter, the columns and totals
        ' repeat _consultarSQLSelect, so a change to a total there has to be made here too.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("Select")
        sqlString.AppendLine("       Cliente.Cd_CarCob,")
        sqlString.AppendLine("       Cliente.Cd_Cliente,")
        sqlString.AppendLine("       Cliente.Cd_CondPagCartaFrete,")
        sqlString.AppendLine("       Cliente.Cd_GrupoCliente,")
        sqlString.AppendLine("       Cliente.Cd_Pag,")
        sqlString.AppendLine("       Cliente.Cd_PessoaUsuaria,")
        sqlString.AppendLine("       Cliente.Ds_EMail,")
        sqlString.AppendLine("       Cliente.Ds_ObservacaoNfFatura,")
        sqlString.AppendLine("       Cliente.Fl_BloqAutCredito,")
        sqlString.AppendLine("       Cliente.Fl_CanCredito,")
        sqlString.AppendLine("       Cliente.Fl_CarCob1,")
        sqlString.AppendLine("       Cliente.Fl_CarCob2,")
        sqlString.AppendLine("       Cliente.Fl_CarCob3,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissao,")
        sqlString.AppendLine("       Cliente.Fl_ChequeEmissaoPreDatado,")
        sqlString.AppendLine("       Cliente.Fl_ChequeTerceiro,")
        sqlString.AppendLine("       Cliente.Fl_CupomAssinado,")
        sqlString.AppendLine("       Cliente.Fl_DigCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Fl_ProAdmCobranca,")
        sqlString.AppendLine("       Cliente.Fl_SempreConsultarCheque,")
        sqlString.AppendLine("       Cliente.Ic_DestacarIcmsST,")
        sqlString.AppendLine("       Cliente.Ic_ExigirHodometroNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_ExigirRequisicaoNaVenda,")
        sqlString.AppendLine("       Cliente.Ic_MascaraCampoExtraCF,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoCartaFrete,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoNegociarPrecoVendaAcertada,")
        sqlString.AppendLine("       Cliente.Ic_PermitidoVale,")
        sqlString.AppendLine("       Cliente.Ic_RestringirVeiculo,")
        sqlString.AppendLine("       Cliente.Ic_Sincronizado,")
        sqlString.AppendLine("       Cliente.Nm_EMailAtualizacao,")
        sqlString.AppendLine("       Cliente.Nm_EMailContasPagar,")
        sqlString.AppendLine("       Cliente.Nm_InfFreAba,")
        sqlString.AppendLine("       Cliente.Nm_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_RefBan1,")
        sqlString.AppendLine("       Cliente.Nm_RefBan2,")
        sqlString.AppendLine("       Cliente.Nm_RefBan3,")
        sqlString.AppendLine("       Cliente.Nm_RefCom1,")
        sqlString.AppendLine("       Cliente.Nm_RefCom2,")
        sqlString.AppendLine("       Cliente.Nm_RefCom3,")
        sqlString.AppendLine("       Cliente.Nm_RefPes1,")
        sqlString.AppendLine("       Cliente.Nm_RefPes2,")
        sqlString.AppendLine("       Cliente.Nm_RefPes3,")
        sqlString.AppendLine("       Cliente.No_ConcederBrinde,")
        sqlString.AppendLine("       Cliente.No_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Cliente.No_ModoRelacionarCupomNfe,")
        sqlString.AppendLine("       Cliente.No_QuandoConsiderarCondEspecialPreco,")
        sqlString.AppendLine("       Cliente.No_RestricaoDeVenda,")
        sqlString.AppendLine("       Cliente.No_SituacaoCredito,")
        sqlString.AppendLine("       Cliente.No_TipoEnvioNF,")
        sqlString.AppendLine("       Cliente.No_TipoPagamento,")
        sqlString.AppendLine("       Cliente.No_TipoPesoCalculoFrete,")
        sqlString.AppendLine("       Cliente.Te_LblCampoExtraCF,")
        sqlString.AppendLine("       Cliente.TL_RefBan1,")
        sqlString.AppendLine("       Cliente.Tl_RefBan2,")
        sqlString.AppendLine("       Cliente.Tl_RefBan3,")
        sqlString.AppendLine("       Cliente.Tl_RefCom1,")
        sqlString.AppendLine("       Cliente.Tl_RefCom2,")
        sqlString.AppendLine("       Cliente.Tl_RefCom3,")
        sqlString.AppendLine("       Cliente.Tl_RefPes1,")
        sqlString.AppendLine("       Cliente.Tl_RefPes2,")
        sqlString.AppendLine("       Cliente.Tl_RefPes3,")
        sqlString.AppendLine("       Cliente.Tx_AcrPag,")
        sqlString.AppendLine("       Cliente.Tx_DesPag,")
        sqlString.AppendLine("       Cliente.Vl_Limite,")
        sqlString.AppendLine("       Cliente.Vl_Salario,")
        sqlString.AppendLine("       Cliente.Ds_Observacao,")
        sqlString.AppendLine("       Cliente.Nm_ApelidoPortalCliente,")
        sqlString.AppendLine("       Cliente.Ic_MostrarLimiteDisponivelNaNfce,")
        sqlString.AppendLine("       Cliente.Ic_GerarBoletoNoFaturamento,")
        sqlString.AppendLine("       Case No_TipoEnvioNF When 1 Then 'NÃO GERAR' When 11 Then 'GERAR NA VENDA' When 12 Then 'GERAR NA FATURA' Else '' End As Ds_TipoEnvioNF,")
        sqlString.AppendLine("       Case No_SituacaoCredito When 1 Then 'CREDITO A DEFINIR' When 2 Then 'CREDITO LIBERADO' When 3 Then 'CREDITO BLOQUEADO' When 4 Then 'CREDITO CANCELADO' When 5 Then 'CREDITO INSOLVENTE' Else '' End As Ds_SituacaoCredito,")
        sqlString.AppendLine("       Case No_RestricaoDeVenda When 0 Then 'NÃO DEFINIDO' When 1 Then 'TODOS DESDE QUE NÃO CONSTE PROIBIÇÃO' When 2 Then 'SOMENTE ITENS COM LIBERAÇÃO' When 3 Then 'ATRAVÉS DE EMPENHO' Else '' End As Ds_RestricaoDeVenda,")
        sqlString.AppendLine("       Case No_LayOutArqImpCartoes When 0 Then 'NENHUM' When 1 Then 'CALU' Else '' End As Ds_LayOutArqImpCartoes,")
        sqlString.AppendLine("       Case No_TipoPesoCalculoFrete When 0 Then 'INDEFINIDO' When 1 Then 'PESOSAIDA' When 2 Then 'PESOCHEGADA' When 3 Then 'MENORPESO' Else '' End As Ds_TipoPesoCalculoFrete,")
        ' Cd_Pessoa is NULL for a client with no Pessoa row. That only happens here when no
        ' document filter is given.
        sqlString.AppendLine("       Pessoa.Cd_Pessoa,")
        sqlString.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("       Pessoa.Cd_EpCob,")
        sqlString.AppendLine("       Pessoa.Cd_Ep,")
        sqlString.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlString.AppendLine("       Pessoa.Cd_Telefone,")
        sqlString.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.Dt_FundNasc,")
        sqlString.AppendLine("       Pessoa.Nm_Fantasia,")
        sqlString.AppendLine("       Pessoa.Nm_Filiacao,")
        sqlString.AppendLine("       Pessoa.Fl_IssRetido,")
        sqlString.AppendLine("       Pessoa.No_Imovel,")
        sqlString.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sqlString.AppendLine("       Pessoa.No_ImovelCob,")
        sqlString.AppendLine("       Pessoa.Cd_Bairro,")
        sqlString.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sqlString.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlString.AppendLine("       Pessoa.Cd_BairroCob,")
        sqlString.AppendLine("       Pessoa.Cd_CidadeCob,")
        sqlString.AppendLine("       Pessoa.Cd_UfCob,")
        sqlString.AppendLine("       Pessoa.Cd_UF,")
        sqlString.AppendLine("       Pessoa.Cd_Cidade,")
        sqlString.AppendLine("       Pessoa.Dt_Inclusao,")
        sqlString.AppendLine("       Pessoa.Cd_IMunicipal,")
        sqlString.AppendLine("       Pessoa.Ds_Complemento,")
        sqlString.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        sqlString.AppendLine("       Case Pessoa.No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.No_ChecksumPAF,")
        sqlString.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        sqlString.AppendLine("       UF.Ds_SiglaUF,")
        sqlString.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sqlString.AppendLine("       Cidade.Nm_Cidade,")
        sqlString.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sqlString.AppendLine("       Bairro.Nm_Bairro,")
        sqlString.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        sqlString.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        sqlString.AppendLine("       TipoLogradouroCob.Cd_TipoLogradouro As Cd_TipoLogradouroCob,")
        ' For a client with no Pessoa row, Pessoa.Cd_CgcCpf is NULL, so both cheque totals come
        ' out as 0 through the outer IsNull.
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf0 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumuloChequeEmitente,")
        sqlString.AppendLine("       IsNull((SELECT Sum(Recebimento.Vl_Recebimento) AS SomaDeVl_Recebimento")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("			          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("			                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_CgcCpf1 = Pessoa.Cd_CgcCpf ")
        sqlString.AppendLine("			          And TipoRecebimento.Fl_eCheque <> 0")
        sqlString.AppendLine("                      AND Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcumulosChequeTerceiro,")
        sqlString.AppendLine("		IsNull((SELECT  Sum(CupomFiscal.Vl_TotalLiquido) AS SomaDeVl_TotalLiquido")
        sqlString.AppendLine("                 FROM   CupomFiscal")
        sqlString.AppendLine("                 WHERE  CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_Cliente= Cliente.Cd_Cliente")
        sqlString.AppendLine("                        AND CupomFiscal.Fl_Fechada = 'N'")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                        AND CupomFiscal.Ic_Excluido = 0),0) + ")
        sqlString.AppendLine("        IsNull((SELECT   Sum(NotaSaida.Vl_TotalLiquido) As SomaNFCe")
        sqlString.AppendLine("                From NotaSaida")
        sqlString.AppendLine("                Where NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                		 And NotaSaida.Cd_TipoNF = 104")
        sqlString.AppendLine("                         And IsNull(NotaSaida.Ic_Faturado,0) = 0")
        sqlString.AppendLine("                         And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                         And NotaSaida.Cd_Operacao = 10")
        sqlString.AppendLine("                         And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_AcumulosAFaturar,")
        sqlString.AppendLine("        IsNull((SELECT  Sum(Vl_CartaFrete) As SomaDeVl_CartaFrete")
        sqlString.AppendLine("                FROM    CartaFrete")
        sqlString.AppendLine("                WHERE   Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                         And No_SituacaoCartaFrete = 2),0) As Vl_AcumulosAFaturarCartaFrete,")
        sqlString.AppendLine("         IsNull((SELECT  Sum(ContaAReceber.Vl_Saldo) AS SomaDeVl_Saldo")
        sqlString.AppendLine("                 FROM    ContaAReceber")
        sqlString.AppendLine("                 WHERE   ContaAReceber.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         AND ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                         AND ContaAReceber.No_SituacaoPagamento IN (1,2)),0) As Vl_AcumulosFaturados,")
        sqlString.AppendLine("         IsNull((SELECT IsNull(Sum(Vl_Haver),0) As Vl_Haver")
        sqlString.AppendLine("                 FROM   Haver")
        sqlString.AppendLine("                        INNER JOIN AdiantamentoCliente ON AdiantamentoCliente.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sqlString.AppendLine("                                   And AdiantamentoCliente.Cd_Haver = Haver.Cd_Haver")
        sqlString.AppendLine("                WHERE  Haver.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And AdiantamentoCliente.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Haver.Ic_HaverLiquidado = 0")
        sqlString.AppendLine("                       And Haver.No_RecebimentoRecebido IS NULL),0) As Vl_TotalAdiantamento,")
        sqlString.AppendLine("        IsNull((SELECT Sum(Vale.Vl_Vale) As Vl_Vale")
        sqlString.AppendLine("                FROM   Vale")
        sqlString.AppendLine("                WHERE  Vale.Cd_PessoaUsuaria =Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And Vale.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Cd_ContaAReceber IS NULL),0) As Vl_AcumulosVales,")
        ' The checksum is taken over this FROM clause with a LEFT JOIN to Pessoa. For a client
        ' with no Pessoa row, the Pessoa columns enter it as NULL.
        sqlString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlString.AppendLine("FROM   Cliente")
        ' Every address lookup below joins through Pessoa columns, so all of them are NULL when
        ' the person is missing.
        sqlString.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")
        sqlString.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlString.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        sqlString.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlString.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        sqlString.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sqlString.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        ' Without a Cd_PessoaUsuaria filter, one row comes back for each Cd_PessoaUsuaria that has
        ' a client with this document number.
        Dim Identificador As Boolean
        ' The document filter is the only optional one here. CdCgcCpf is tested only for
        ' emptiness; its value reaches SQL through @CdCgcCpf.
        If Not CdCgcCpf = String.Empty Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' Equality on Pessoa.Cd_CgcCpf. One row comes back for each Cliente row whose code
            ' equals the code of a person holding that number.
            sqlString.AppendLine("Pessoa.Cd_CgcCpf =@CdCgcCpf")
        End If

        ' The text has no ORDER BY, so rows for several Cd_PessoaUsuaria values come back in no
        ' set order.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Recomputes and stores, on the server, the PAF record checksum of one person from Cd_CgcCpf,
    ''' Cd_IEstRg, Cd_IMunicipal and Nm_Pessoa, together with a fixed leading literal.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sqlString As New StringBuilder

        ' Only No_CheckSumPAF is set and no other Pessoa column changes. The statement is run
        ' after any insert or update that writes those four fields.
        sqlString.AppendLine("Update Pessoa")
        ' The leading string literal and the list and order of the four fields must match
        ' _selectValidarCheckSumDeRegistroPAFSQL exactly. Changing either side alone makes every
        ' record fail validation.
        sqlString.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)")
        ' For a Cd_Pessoa with no row, nothing is updated and no error is raised.
        sqlString.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        ' The statement returns no rows; _selectValidarCheckSumDeRegistroPAFSQL reads the stored
        ' value back.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' The table checksum is simply the number of Pessoa rows, e.g. 500 persons store 500. It must
    ''' be rerun after every Pessoa insert or delete, or validation reports a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the current Pessoa row count in the CheckSumTabela row named 'Pessoa'. The text
        ' has no parameters.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("UPDATE CheckSumTabela")
        ' Count ignores NULL Cd_Pessoa values and returns 0 on an empty table. The IsNull
        ' therefore never changes the result.
        sqlString.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        ' If CheckSumTabela has no 'Pessoa' row, this UPDATE changes nothing and creates no row.
        sqlString.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        ' The statement returns no rows; _selectValidarCheckSumDeTabelaPAFSQL reads the stored
        ' count back.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Returns the current Pessoa row count minus the stored count. For example, 501 rows against a
    ''' stored 500 give 1, and matching counts give 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' The text has no parameters, and the count covers the whole Pessoa table rather than one
        ' person.
        Dim sqlString As New StringBuilder

        ' If CheckSumTabela has no 'Pessoa' row, the inner SELECT yields NULL and the whole
        ' difference is NULL, not 0.
        sqlString.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        ' The inner SELECT must return at most one row. Two 'Pessoa' rows in CheckSumTabela would
        ' make this scalar subquery fail at run time.
        sqlString.AppendLine("                                              FROM   CheckSumTabela")
        sqlString.AppendLine("                                              WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa')) As Qt_DiferencaCheckSum")
        ' With no GROUP BY the aggregate returns exactly one row, even for an empty table, so 0
        ' persons against a stored 0 give 0. Fewer rows than stored give a negative number: 499
        ' against 500 gives -1.
        sqlString.AppendLine("FROM Pessoa")

        ' The difference comes back in the single column Qt_DiferencaCheckSum.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Returns, for one person, the absolute stored PAF checksum minus the absolute value
    ''' recomputed from the same literal and four fields that _selectUpDateCheckSumDeRegistroPAFSQL
    ''' uses. Zero means the fields still agree with the stored value. For example, stored 4512 and
    ''' recomputed 4512 give 0, while stored 4512 and recomputed 4513 give -1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sqlString As New StringBuilder

        ' A NULL stored checksum is read as 0, so such a record matches only when the recomputed
        ' value is 0. ABS is applied to both sides, so a stored -N and a computed N also give 0.
        sqlString.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        ' For a Cd_Pessoa with no row, no row comes back at all rather than a difference.
        sqlString.AppendLine("FROM   Pessoa")
        ' @Cd_Pessoa uses the underscore name, like the Pessoa insert, update and delete.
        sqlString.AppendLine("WHERE  Cd_Pessoa =@Cd_Pessoa")

        ' The result is a single column, Qt_DiferencaCheckSum, and at most one row.
        Return sqlString.ToString
    End Function

    Friend Shared Function _consultarClienteSQL(ByVal CdPessoaUsuaria As Int32, ByVal NmCliente As String, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Int32) As String
        Dim sqlString As New StringBuilder

        ' No totals are computed here. _consultarCreditoClienteSQL returns these same first six
        ' columns plus the accumulated amounts.
        sqlString.AppendLine("SELECT Cliente.Cd_Cliente,")
        ' The name comes back as Nm_Pessoa here, not under the Nm_Cliente alias used by the full
        ' client reads.
        sqlString.AppendLine("       Pessoa.Nm_Pessoa,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("	   Cliente.Vl_Limite,")
        sqlString.AppendLine("	   Cliente.No_SituacaoCredito,")
        ' This CASE has no Else, so codes outside 1 to 5 give NULL, unlike the empty string the
        ' other client queries return.
        sqlString.AppendLine("	   Case Cliente.No_SituacaoCredito")
        sqlString.AppendLine("	        When 1 Then 'A DEFINIR'")
        sqlString.AppendLine("	        When 2 Then 'LIBERADO'")
        sqlString.AppendLine("	        When 3 Then 'BLOQUEADO'")
        sqlString.AppendLine("	        When 4 Then 'CANCELADO'")
        sqlString.AppendLine("	        When 5 Then 'INSOLVENTE'")
        sqlString.AppendLine("	   End As Ds_SituacaoCredito")
        sqlString.AppendLine("FROM   Cliente")
        ' Clients without a Pessoa row are not listed, because of the INNER JOIN.
        sqlString.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        ' WHERE is always present, so the optional filters below start with And and need no
        ' Identificador flag.
        sqlString.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        ' String.IsNullOrEmpty treats Nothing and "" alike, the same as the = String.Empty tests
        ' in the other builders.
        If Not String.IsNullOrEmpty(NmCliente) Then
            ' No wildcard is added here. 'MARIA%' matches names that start with MARIA, while
            ' 'MARIA' matches only that exact name.
            sqlString.AppendLine("       And Pessoa.Nm_Pessoa Like @NmCliente")
        End If

        If Not String.IsNullOrEmpty(CdCgcCpf) Then
            ' Equality test: the document must match the stored text exactly.
            sqlString.AppendLine("       And Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If

        ' A zero situation means any situation, so this filter cannot select clients whose
        ' situation code is 0.
        If NoSituacaoCredito <> 0 Then
            sqlString.AppendLine("       And Cliente.No_SituacaoCredito = @NoSituacaoCredito")
        End If


        ' Example: NmCliente 'A%', an empty CdCgcCpf and situation 3 give WHERE
        ' Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria And Pessoa.Nm_Pessoa Like @NmCliente And
        ' Cliente.No_SituacaoCredito = @NoSituacaoCredito.
        Return sqlString.ToString
    End Function

    Friend Shared Function _consultarCreditoClienteSQL(ByVal CdPessoaUsuaria As Int32, ByVal CdCliente As Int32, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Int32) As String
        Dim sqlString As New StringBuilder

        ' Aliases differ from the full client reads: Vl_CartaFreteAFaturar, Vl_ValeAFaturar and
        ' Vl_ContaAReceber replace Vl_AcumulosAFaturarCartaFrete, Vl_AcumulosVales and
        ' Vl_AcumulosFaturados, so readers use different names for the two result sets.
        sqlString.AppendLine("SELECT Cliente.Cd_Cliente,")
        sqlString.AppendLine("       Pessoa.Nm_Pessoa,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("	   Cliente.Vl_Limite,")
        sqlString.AppendLine("	   Cliente.No_SituacaoCredito,")
        ' The labels have no 'CREDITO' prefix, matching _consultarClienteSQL rather than the full
        ' client reads.
        sqlString.AppendLine("	   Case Cliente.No_SituacaoCredito")
        sqlString.AppendLine("	        When 1 Then 'A DEFINIR'")
        sqlString.AppendLine("	        When 2 Then 'LIBERADO'")
        sqlString.AppendLine("	        When 3 Then 'BLOQUEADO'")
        sqlString.AppendLine("	        When 4 Then 'CANCELADO'")
        sqlString.AppendLine("	        When 5 Then 'INSOLVENTE'")
        sqlString.AppendLine("	   End As Ds_SituacaoCredito,")
        ' Unlike the other client queries, cheque receipts here are limited to the client's
        ' Cd_PessoaUsuaria, and a NULL Fl_eCheque counts as not a cheque.
        sqlString.AppendLine("	   IsNull((SELECT Sum(Recebimento.Vl_Recebimento)")
        ' For example, a cheque of 200 recorded under another Cd_PessoaUsuaria for the same
        ' document is counted by the full client reads but not by Vl_AcmuloChequeEmitente here.
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("                      INNER JOIN TipoRecebimento ON Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento And TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                      And Recebimento.Cd_CgcCpf0 = Pessoa.Cd_CgcCpf")
        sqlString.AppendLine("                      And IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
        sqlString.AppendLine("					  And Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcmuloChequeEmitente,")
        sqlString.AppendLine("	   IsNull((SELECT Sum(Recebimento.Vl_Recebimento)")
        sqlString.AppendLine("               FROM   Recebimento")
        sqlString.AppendLine("                      INNER JOIN TipoRecebimento ON Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento And TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlString.AppendLine("               WHERE  Recebimento.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                      And Recebimento.Cd_CgcCpf1 = Pessoa.Cd_CgcCpf")
        sqlString.AppendLine("                      And IsNull(TipoRecebimento.Fl_eCheque,0) <> 0")
        sqlString.AppendLine("					  And Recebimento.Dt_Recebimento >= Convert(Date,Getdate())),0) As Vl_AcmuloChequeTerceiro,")
        ' Coupons and unbilled NFC-e notes use the same filters as the full client reads, and the
        ' two sums are added into one column.
        sqlString.AppendLine("		IsNull((SELECT  Sum(CupomFiscal.Vl_TotalLiquido) AS SomaDeVl_TotalLiquido")
        sqlString.AppendLine("                 FROM   CupomFiscal")
        sqlString.AppendLine("                 WHERE  CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_Cliente= Cliente.Cd_Cliente")
        sqlString.AppendLine("                        AND CupomFiscal.Fl_Fechada = 'N'")
        sqlString.AppendLine("                        AND CupomFiscal.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                        AND CupomFiscal.Ic_Excluido = 0),0) + ")
        sqlString.AppendLine("        IsNull((SELECT   Sum(NotaSaida.Vl_TotalLiquido) As SomaNFCe")
        sqlString.AppendLine("                From NotaSaida")
        sqlString.AppendLine("                Where NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                         And NotaSaida.Cd_Pessoa = Cliente.Cd_Cliente")
        sqlString.AppendLine("                		 And NotaSaida.Cd_TipoNF = 104")
        sqlString.AppendLine("                         And IsNull(NotaSaida.Ic_Faturado,0) = 0")
        sqlString.AppendLine("                         And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sqlString.AppendLine("                         And NotaSaida.Cd_Operacao = 10")
        ' Vl_CupomNaoFaturado holds the same coupon-plus-NFC-e total that the other queries name
        ' Vl_AcumulosAFaturar.
        sqlString.AppendLine("                         And NotaSaida.No_StatusNFe IN (0,1,4)),0) As Vl_CupomNaoFaturado,")

        ' The inner IsNull already makes an empty sum 0. The column alias follows without As,
        ' which T-SQL accepts.
        sqlString.AppendLine("		IsNull((SELECT IsNull(Sum(Vl_CartaFrete),0) ")
        sqlString.AppendLine("                FROM   CartaFrete")
        sqlString.AppendLine("                WHERE  Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And No_SituacaoCartaFrete = 2),0) Vl_CartaFreteAFaturar,")

        ' Vouchers count only while Cd_ContaAReceber is NULL, the same rule as Vl_AcumulosVales.
        sqlString.AppendLine("		IsNull((SELECT IsNull(Sum(Vl_Vale),0) ")
        sqlString.AppendLine("                FROM   Vale")
        sqlString.AppendLine("                WHERE  Vale.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sqlString.AppendLine("                       And Vale.Cd_Cliente = Cliente.Cd_Cliente")
        sqlString.AppendLine("                       And Vale.Cd_ContaAReceber IS NULL),0) Vl_ValeAFaturar,")

        ' Receivables total Vl_Saldo in payment situations 1 and 2, the same rule as
        ' Vl_AcumulosFaturados.
        sqlString.AppendLine("        IsNull((SELECT Sum(ContaAReceber.Vl_Saldo)")
        sqlString.AppendLine("                FROM     ContaAReceber")
        sqlString.AppendLine("                WHERE    ContaAReceber.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        ' Pessoa.Cd_Pessoa equals Cliente.Cd_Cliente through the join, so this matches the same
        ' receivables as the other queries.
        sqlString.AppendLine("                         AND ContaAReceber.Cd_Pessoa = Pessoa.Cd_Pessoa")
        sqlString.AppendLine("                         AND ContaAReceber.No_SituacaoPagamento IN (1,2)),0) As Vl_ContaAReceber")
        ' One row returns per client of the given Cd_PessoaUsuaria that has a Pessoa row.
        sqlString.AppendLine("FROM   Cliente")
        sqlString.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Cliente.Cd_Cliente")
        ' With CdCliente 0, an empty CdCgcCpf and NoSituacaoCredito 0, only this condition
        ' remains, and every client of that Cd_PessoaUsuaria is listed.
        sqlString.AppendLine("WHERE  Cliente.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        ' Client code 0 adds no filter, and every client of that Cd_PessoaUsuaria is returned.
        If CdCliente <> 0 Then
            ' @CdCliente appears in the text only in this branch, so it needs binding only when
            ' CdCliente is nonzero.
            sqlString.AppendLine("       And Cliente.Cd_Cliente = @CdCliente")
        End If

        ' As in _consultarClienteSQL, Nothing and an empty string both skip the document filter.
        If Not String.IsNullOrEmpty(CdCgcCpf) Then
            sqlString.AppendLine("       And Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If

        ' Zero means any credit situation, the same rule as in _consultarClienteSQL.
        If NoSituacaoCredito <> 0 Then
            sqlString.AppendLine("       And Cliente.No_SituacaoCredito = @NoSituacaoCredito")
        End If


        ' The text has no ORDER BY, so rows come back in whatever order SQL Server produces.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Builds a partial UPDATE. NoSituacaoCredito = 0 leaves the credit situation as it is, and
    ''' VlLimite = -1 leaves the limit as it is. A limit of 0 is written as 0. With both left
    ''' unchanged nothing follows Set and the statement does not parse, so at least one must be
    ''' given.
    ''' </summary>
    Friend Shared Function _alterarCreditoDoClienteSQL(ByVal CdPessoaUsuaria As Int32, ByVal CdCliente As Int32, ByVal NoSituacaoCredito As Int32, ByVal VlLimite As Decimal)
        ' The text is built as three parts: the UpDate line, then Set with the chosen assignments,
        ' then the two WHERE lines.
        Dim sqlString As New StringBuilder

        ' FlIdentificador starts False and becomes True only after the situation assignment is
        ' written.
        Dim FlIdentificador As Boolean = False

        sqlString.AppendLine("UpDate Cliente")
        ' Append, not AppendLine, keeps the first assignment on the same line as Set.
        sqlString.Append("Set   ")
        ' Zero means no situation change, so this method cannot set a client to situation 0.
        If NoSituacaoCredito <> 0 Then
            ' Append leaves the line open, and the trailing space keeps this assignment apart from
            ' what follows: the Vl_Limite part, or the Where line appended next when the limit is
            ' left as it is.
            sqlString.Append("      No_SituacaoCredito = @NoSituacaoCredito ")
            FlIdentificador = True
        End If

        ' Example: situation 3 with limit 1500 builds 'Set No_SituacaoCredito = @NoSituacaoCredito
        ' ,Vl_Limite = @VlLimite'. Situation 0 with limit 1500 builds 'Set Vl_Limite = @VlLimite'
        ' with no leading comma.
        If VlLimite <> -1 Then
            ' FlIdentificador records whether an assignment was already written, so the comma is
            ' placed only between two assignments.
            If FlIdentificador Then
                ' The limit assignment uses AppendLine, so in this branch the Where clause starts
                ' on its own line.
                sqlString.AppendLine("      ,Vl_Limite = @VlLimite ")
            Else
                ' A limit of 0 reaches this branch too, because only -1 is skipped.
                sqlString.AppendLine("      Vl_Limite = @VlLimite ")
            End If
        End If

        ' Both keys are always in the WHERE clause, so @CdPessoaUsuaria and @CdCliente must always
        ' be bound, whichever fields are changed.
        sqlString.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Example: situation 2 with limit -1 gives 'Set No_SituacaoCredito = @NoSituacaoCredito
        ' Where Cd_PessoaUsuaria = @CdPessoaUsuaria' on one line, followed by 'And Cd_Cliente
        ' =@CdCliente'.
        sqlString.AppendLine("       And Cd_Cliente =@CdCliente")

        ' The function has no As clause, so callers receive this string typed as Object.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Returns No_ConcederBrinde for one client. No row comes back when the client does not exist
    ''' for that Cd_PessoaUsuaria.
    ''' </summary>
    Friend Shared Function _VerificarSeClientePodeReceberBrindeSQL()
        ' Like _alterarCreditoDoClienteSQL, this function has no As clause, so the text is
        ' returned typed as Object.
        Dim sqlString As New StringBuilder

        ' Only No_ConcederBrinde is read. Whatever its numbers mean is decided by the code that
        ' reads the row.
        sqlString.AppendLine("Select No_ConcederBrinde")
        sqlString.AppendLine("From   Cliente")
        ' @CdPessoaUsuaria and @CdCliente are always in the text and must both be bound.
        sqlString.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlString.AppendLine("       And Cd_Cliente = @CdCliente")

        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Starts from Pessoa and LEFT JOINs Cliente, so persons who are not clients are returned too,
    ''' with NULL e-mail columns. With CdPessoa 0 every person is returned.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Int32) As String


        ' CdPessoa is passed ByRef but only read, so the caller's variable keeps its value.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("SELECT ")
        sqlString.AppendLine("       Pessoa.Cd_Pessoa,")
        sqlString.AppendLine("       Pessoa.Cd_Bairro,")
        sqlString.AppendLine("       Pessoa.Cd_BairroCob,")
        sqlString.AppendLine("       Pessoa.Cd_CgcCpf,")
        sqlString.AppendLine("       Pessoa.Cd_Cidade,")
        sqlString.AppendLine("       Pessoa.Cd_CidadeCob,")
        sqlString.AppendLine("       Pessoa.Cd_Ep,")
        sqlString.AppendLine("       Pessoa.Cd_EpCob,")
        sqlString.AppendLine("       Pessoa.Cd_IEstRg,")
        sqlString.AppendLine("       Pessoa.Cd_IMunicipal,")
        sqlString.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        sqlString.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        sqlString.AppendLine("       Pessoa.Cd_Telefone,")
        sqlString.AppendLine("       Pessoa.Cd_UF,")
        sqlString.AppendLine("       Pessoa.Cd_UfCob,")
        sqlString.AppendLine("       Pessoa.Ds_Complemento,")
        sqlString.AppendLine("       Pessoa.Ds_ComplementoCob,")
        sqlString.AppendLine("       Pessoa.Dt_FundNasc,")
        sqlString.AppendLine("       Pessoa.Dt_Inclusao,")
        sqlString.AppendLine("       Pessoa.Fl_IssRetido,")
        ' Ic_Sincronizado here is Pessoa's own flag. The client reads return
        ' Cliente.Ic_Sincronizado, and the two are written by different statements.
        sqlString.AppendLine("       Pessoa.Ic_Sincronizado,")
        sqlString.AppendLine("       Pessoa.Nm_Fantasia,")
        sqlString.AppendLine("       Pessoa.Nm_Filiacao,")
        ' The person's name comes back as Nm_Cliente even for persons with no Cliente row,
        ' matching the alias of the client reads.
        sqlString.AppendLine("       Pessoa.Nm_Pessoa As Nm_Cliente,")
        sqlString.AppendLine("       Pessoa.No_ChecksumPAF,")
        sqlString.AppendLine("       Pessoa.No_Imovel,")
        sqlString.AppendLine("       Pessoa.No_ImovelCob,")
        sqlString.AppendLine("       Pessoa.No_TipoPessoa,")
        sqlString.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        sqlString.AppendLine("       Pessoa.Im_Pessoa,")
        sqlString.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        sqlString.AppendLine("       UF.Ds_SiglaUF,")
        sqlString.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        sqlString.AppendLine("       Cidade.Nm_Cidade,")
        sqlString.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        sqlString.AppendLine("       Pessoa.Nm_Logradouro,")
        sqlString.AppendLine("       Pessoa.Nm_LogradouroCob,")
        sqlString.AppendLine("       Bairro.Nm_Bairro,")
        sqlString.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' Cliente.Ds_EMail is renamed Ds_EMailCliente here. Code expecting the Ds_EMail name used
        ' by the client reads will not find it in this result.
        sqlString.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        sqlString.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        ' This checksum covers Pessoa, the lookup tables and Cliente, a different set of tables
        ' from the client queries, so the two values cannot be compared. TipoLogradouro is joined
        ' without any selected column, so its columns count only in this checksum.
        sqlString.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' Pessoa drives the query, so every person row is returned when no code is given.
        sqlString.AppendLine("FROM   Pessoa")
        sqlString.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        sqlString.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        sqlString.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        sqlString.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")

        sqlString.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        sqlString.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        sqlString.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        sqlString.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        ' Cliente is joined on the code alone, without Cd_PessoaUsuaria. A person who is a client
        ' under two Cd_PessoaUsuaria values therefore comes back as two rows.
        sqlString.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")

        Dim Identificador As Boolean
        ' There is only one filter, so when CdPessoa is nonzero the Identificador check always
        ' writes WHERE.
        If CdPessoa <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' The filter is named @CdPessoa here, while the Pessoa insert, update and delete use
            ' @Cd_Pessoa.
            sqlString.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        ' The text has no ORDER BY, so with CdPessoa 0 persons come back in whatever order SQL
        ' Server produces.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' No_ChecksumPAF is written from the parameter. Run _selectUpDateCheckSumDeRegistroPAFSQL
    ''' afterwards to store the server-computed value. The Pessoa row count changes, so the table
    ''' checksum needs updating too.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String
        ' Columns and placeholders are paired by position, as in the client insert, and each
        ' placeholder carries its column's name.
        Dim sqlString As New StringBuilder

        sqlString.AppendLine("INSERT INTO Pessoa")
        ' Cd_Pessoa is supplied by the caller. _consultarSQLSelectIdentificador is this class's
        ' builder for new person codes, and the same value must be used as Cd_Cliente for the
        ' person to appear as that client.
        sqlString.AppendLine("           (Cd_Pessoa")
        sqlString.AppendLine("           ,Cd_Bairro")
        sqlString.AppendLine("           ,Cd_BairroCob")
        sqlString.AppendLine("           ,Cd_CgcCpf")
        sqlString.AppendLine("           ,Cd_Cidade")
        sqlString.AppendLine("           ,Cd_CidadeCob")
        sqlString.AppendLine("           ,Cd_Ep")
        sqlString.AppendLine("           ,Cd_EpCob")
        sqlString.AppendLine("           ,Cd_IEstRg")
        sqlString.AppendLine("           ,Cd_IMunicipal")
        sqlString.AppendLine("           ,Cd_TipoLogradouro")
        sqlString.AppendLine("           ,Cd_TipoLogradouroCob")
        sqlString.AppendLine("           ,Cd_Telefone")
        sqlString.AppendLine("           ,Cd_UF")
        sqlString.AppendLine("           ,Cd_UfCob")
        sqlString.AppendLine("           ,Ds_Complemento")
        sqlString.AppendLine("           ,Ds_ComplementoCob")
        sqlString.AppendLine("           ,Dt_FundNasc")
        ' Dt_Inclusao comes from the parameter; this statement applies no server date.
        sqlString.AppendLine("           ,Dt_Inclusao")
        sqlString.AppendLine("           ,Fl_IssRetido")
        sqlString.AppendLine("           ,Ic_Sincronizado")
        sqlString.AppendLine("           ,Nm_Fantasia")
        sqlString.AppendLine("           ,Nm_Filiacao")
        sqlString.AppendLine("           ,Nm_Pessoa")
        ' Until the record checksum update runs, validation compares the recomputed value with
        ' whatever is passed here. A 0 or NULL passed here reports a difference unless the
        ' recomputed value is itself 0.
        sqlString.AppendLine("           ,No_ChecksumPAF")
        sqlString.AppendLine("           ,No_Imovel")
        sqlString.AppendLine("           ,No_ImovelCob")
        sqlString.AppendLine("           ,No_TipoPessoa")
        sqlString.AppendLine("           ,Nm_Logradouro")
        sqlString.AppendLine("           ,Nm_LogradouroCob")
        sqlString.AppendLine("           ,Ds_PontoDeReferencia")
        ' Im_Pessoa closes the column list. New columns go before the parenthesis in both lists,
        ' in matching positions.
        sqlString.AppendLine("           ,Im_Pessoa)")
        sqlString.AppendLine("VALUES")
        sqlString.AppendLine("           (@Cd_Pessoa")
        sqlString.AppendLine("           ,@Cd_Bairro")
        sqlString.AppendLine("           ,@Cd_BairroCob")
        sqlString.AppendLine("           ,@Cd_CgcCpf")
        sqlString.AppendLine("           ,@Cd_Cidade")
        sqlString.AppendLine("           ,@Cd_CidadeCob")
        sqlString.AppendLine("           ,@Cd_Ep")
        sqlString.AppendLine("           ,@Cd_EpCob")
        sqlString.AppendLine("           ,@Cd_IEstRg")
        sqlString.AppendLine("           ,@Cd_IMunicipal")
        sqlString.AppendLine("           ,@Cd_TipoLogradouro")
        sqlString.AppendLine("           ,@Cd_TipoLogradouroCob")
        sqlString.AppendLine("           ,@Cd_Telefone")
        sqlString.AppendLine("           ,@Cd_UF")
        sqlString.AppendLine("           ,@Cd_UfCob")
        sqlString.AppendLine("           ,@Ds_Complemento")
        sqlString.AppendLine("           ,@Ds_ComplementoCob")
        sqlString.AppendLine("           ,@Dt_FundNasc")
        sqlString.AppendLine("           ,@Dt_Inclusao")
        sqlString.AppendLine("           ,@Fl_IssRetido")
        sqlString.AppendLine("           ,@Ic_Sincronizado")
        sqlString.AppendLine("           ,@Nm_Fantasia")
        sqlString.AppendLine("           ,@Nm_Filiacao")
        sqlString.AppendLine("           ,@Nm_Pessoa")
        sqlString.AppendLine("           ,@No_ChecksumPAF")
        sqlString.AppendLine("           ,@No_Imovel")
        sqlString.AppendLine("           ,@No_ImovelCob")
        sqlString.AppendLine("           ,@No_TipoPessoa")
        sqlString.AppendLine("           ,@Nm_Logradouro")
        sqlString.AppendLine("           ,@Nm_LogradouroCob")
        sqlString.AppendLine("           ,@Ds_PontoDeReferencia")
        sqlString.AppendLine("           ,@Im_Pessoa)")


        ' The text holds a single INSERT with no transaction of its own. The checksum updates that
        ' follow it are separate statements.
        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Dt_Inclusao and No_ChecksumPAF are overwritten from parameters like every other column.
    ''' Cd_Pessoa is only the key. Changing Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal or Nm_Pessoa
    ''' requires recomputing the record checksum.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String
        Dim sqlString As New StringBuilder

        ' Every listed column is overwritten, so the caller must pass the full set of values,
        ' unchanged ones included, or the stored values are replaced.
        sqlString.AppendLine("Update Pessoa")
        sqlString.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        sqlString.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        sqlString.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        sqlString.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        sqlString.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        sqlString.AppendLine("      ,Cd_Ep = @Cd_Ep")
        sqlString.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        sqlString.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        sqlString.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        sqlString.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        sqlString.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        sqlString.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        sqlString.AppendLine("      ,Cd_UF = @Cd_UF")
        sqlString.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        sqlString.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        sqlString.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        sqlString.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        sqlString.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        sqlString.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        sqlString.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sqlString.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        sqlString.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        sqlString.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        ' The passed value is stored first. Running _selectUpDateCheckSumDeRegistroPAFSQL
        ' afterwards replaces it with the value computed from the updated fields.
        sqlString.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sqlString.AppendLine("      ,No_Imovel = @No_Imovel")
        sqlString.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        sqlString.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        sqlString.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        sqlString.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        sqlString.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        sqlString.AppendLine("      ,Im_Pessoa =@Im_Pessoa")
        ' Cd_Pessoa is matched alone, with no Cd_PessoaUsuaria. Every Cliente row with this code
        ' shares the person data written here.
        sqlString.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        ' The Pessoa row count does not change here, so the table checksum stays valid after an
        ' update.
        Return sqlString.ToString

    End Function

    ''' <summary>
    ''' Removing a person changes the Pessoa row count, so the table checksum no longer matches
    ''' until it is updated.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String
        Dim sqlString As New StringBuilder

        ' Each removed person makes _selectValidarCheckSumDeTabelaPAFSQL return one less, e.g. -1
        ' after one delete, until the table checksum is stored again.
        sqlString.AppendLine("DELETE ")
        sqlString.AppendLine("FROM   Pessoa")
        ' Cliente rows with this code are not removed. The joined client reads stop listing them,
        ' while _existeSQLSelect still finds them.
        sqlString.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return sqlString.ToString
    End Function

    ''' <summary>
    ''' Selects only the key. With CdPessoa 0 no WHERE is written and every person is returned.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Int32) As String


        Dim sqlString As New StringBuilder

        ' Only the key is selected, so existence is judged by whether any row comes back.
        sqlString.AppendLine("SELECT ")
        sqlString.AppendLine("       Pessoa.Cd_Pessoa")
        sqlString.AppendLine("FROM   Pessoa")

        Dim Identificador As Boolean
        If CdPessoa <> 0 Then
            If Not Identificador Then
                sqlString.AppendLine("WHERE    ")
                Identificador = True
            Else
                sqlString.AppendLine("         And ")
            End If
            ' The parameter is named @CdPessoa, as in _obterPessoaSQL.
            sqlString.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        ' No join is written, so the result depends on the Pessoa table alone.
        Return sqlString.ToString
    End Function

End Class
