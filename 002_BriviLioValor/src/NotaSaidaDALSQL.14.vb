' Builds T-SQL script text for the outgoing-invoice data layer. Each Friend Shared function
' returns a parameterized string, and the caller must bind the named parameters (@CdPessoaUsuaria,
' @CdTipoNF, @NoNota and others) before it runs the script. The functions share no state and need
' no particular call order. The largest script copies an invoice and its items under a new number
' inside one transaction, marks the original as replaced and moves its receipt links to the copy.
' The other scripts list card receipts for a day, copy Cd_Pessoa into Cd_Destinatario, find
' earlier pending sales from the same computer and total the TEF-backed receipts of one invoice.
Imports BriviLio.Valor.Comum.Enumerador
Partial Class NotaSaidaDALSQL

    Friend Shared Function _recriarUmaNovaNotaSaidaQuandoEntrarEmOffLineSQL() As String
        Dim sbSQL As New System.Text.StringBuilder()

        sbSQL.AppendLine("-- Executando a tarefa em transação")
        sbSQL.AppendLine("BEGIN TRANSACTION")
        sbSQL.AppendLine("")

        ' Every statement sits inside TRY, so a failure anywhere jumps to CATCH, which rolls back
        ' the whole transaction, including the sequence increment below.
        sbSQL.AppendLine("BEGIN TRY")
        sbSQL.AppendLine("")

        sbSQL.AppendLine("Declare @No_NotaNova As integer")
        sbSQL.AppendLine("Declare @Cd_SequencialNota As integer")
        sbSQL.AppendLine("")
        ' SELECT INTO fails if #NoNota already exists in the session, so any table left over from
        ' an earlier run on the same connection is dropped first.
        sbSQL.AppendLine("IF OBJECT_ID('tempdb..#NoNota') IS NOT NULL")
        sbSQL.AppendLine("DROP TABLE #NoNota")
        sbSQL.AppendLine("")
        ' The next number must be free in both NotaSaida and NotaEntrada for this user and invoice
        ' type. Each table adds one candidate row, and IsNull turns an empty table into a
        ' candidate of 1.
        sbSQL.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        sbSQL.AppendLine("INTO   #NoNota")
        sbSQL.AppendLine("FROM   NotaSaida")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("")
        sbSQL.AppendLine("INSERT INTO #NoNota")
        sbSQL.AppendLine("SELECT IsNull(MAX(No_Nota),0) + 1 As ProximoNo_Nota")
        sbSQL.AppendLine("FROM   NotaEntrada")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("")
        ' The larger candidate wins. For example, NotaSaida max 120 and NotaEntrada max 95 give
        ' candidates 121 and 96, so @No_NotaNova is 121. With no rows in either table it is 1.
        sbSQL.AppendLine("Set @No_NotaNova = (SELECT Max(ProximoNo_Nota) As ProximoNo_Nota")
        sbSQL.AppendLine("                    FROM   #NoNota)")
        sbSQL.AppendLine("")
        ' The sequence code is the current No_Sequencial text followed by the Parametro.No_BD
        ' text, converted back to an integer. For example, 57 and 3 give '57' + '3', which is 573.
        ' The tables are cross-joined, so the subquery must yield exactly one row. More than one
        ' row raises an error that lands in CATCH.
        sbSQL.AppendLine("Set @Cd_SequencialNota = (Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sbSQL.AppendLine("                          FROM   SequenciadorGeral, Parametro  ")
        sbSQL.AppendLine("                          WHERE  Nm_Atributo = 'Cd_SequencialNota')")
        sbSQL.AppendLine("")
        ' The counter is advanced only after the current value has been read. The current call
        ' therefore uses that value, and the next call gets the one after it.
        sbSQL.AppendLine("UPDATE SequenciadorGeral ")
        sbSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sbSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_SequencialNota'")


        sbSQL.AppendLine("")
        ' The column list and the SELECT list below are matched by position. Adding or removing a
        ' column requires editing both lists at the same spot.
        sbSQL.AppendLine("INSERT INTO NotaSaida (Cd_PessoaUsuaria,No_Nota,Cd_Veiculo,Dt_Emissao,Dt_Vencimento,No_Km,Vl_Total,Vl_TotalLiquido,Cd_ContaAReceber")
        sbSQL.AppendLine("                      ,Cd_Caixa,Nm_IdCliente,Hr_Emissao,Vl_TotProd,Vl_BasCalIcms,Vl_Icms,Vl_TotSer,Vl_BasCalIss")
        sbSQL.AppendLine("                      ,Vl_Iss,Tx_Iss,Cd_Cfop,Vl_IssRetido,No_CupomFinal,Cd_Operacao,Vl_Isentas,Vl_SubTrib,Fl_NfServicosDeCupom")
        sbSQL.AppendLine("                      ,Fl_FatVariosCupons,Fl_FatUnicoCupom,Vl_IcmsST,Vl_IPI,Cd_SequencialNota,Cd_TipoNF,Vl_BasCalIcmsST")
        sbSQL.AppendLine("                      ,Cd_Transportador,Ic_Concluido,Ic_Cancelada,Vl_OutrasDespesas,Vl_IcmsStAnterior,Vl_BaseCalculoIcmsStAnterior")
        sbSQL.AppendLine("                      ,Ic_DestacadoIcmsST,Vl_Frete,Cd_Pessoa,No_StatusNFe,Ds_ChaveNfe,Ds_ProtocoloNfe,Dt_Saida,Ds_ProtocoloCancelamento")
        sbSQL.AppendLine("                      ,Ds_LoteSefaz,Nm_Observacao,Vl_Seguro,Vl_Desconto,Vl_Acrescimo,No_ChecksumPAF,Ic_Sincronizado,No_Atualizacao")
        sbSQL.AppendLine("                      ,No_BDFezAtualizacao,Ds_MotivoRejeicao,Ds_ImpostoIBPT,Ds_ChaveNfeOrigem,Cd_CartaoFidelidade,Cd_TipoVenda")
        sbSQL.AppendLine("                      ,Cd_Vendedor,Id_Empenho,Dt_LimiteTransmissaoNf,Ds_XML,Dt_Faturamento,Ds_SerieComputador,Ic_Faturado")
        sbSQL.AppendLine("                      ,Cd_CaixaOrigem,No_AndamentoVenda,Ic_ConcluidoVenda,Ic_FazerEntrega,No_AndamentoEntrega,No_SenhaChamadaCliente")
        sbSQL.AppendLine("                      ,Vl_Entrega,Tx_Desconto,Ic_ParaViagem,No_TipoPessoa,Ds_MesAnoReferencia,Dt_EfetuadoFaturamento,No_KmAnterior")
        sbSQL.AppendLine("                      ,Qt_MediaKmPorLitro,Qt_KmRodado,No_Requisicao,Nm_Motorista,Ds_Pedido,Nm_Computador,No_ModalidadeDoFrete,Ds_EspecieDoVolumeTransportado")
        sbSQL.AppendLine("                      ,Qt_VolumeTransportado,Qt_PesoLiquido,Qt_PesoBruto)")
        ' Most columns are copied unchanged from the source invoice. The exceptions are the new
        ' number and sequence code, a status of 0, cleared key, protocol, cancellation protocol
        ' and XML, a fixed offline rejection text, and a transmission deadline one hour after the
        ' server's current time.
        sbSQL.AppendLine("SELECT Cd_PessoaUsuaria")
        sbSQL.AppendLine("      ,@No_NotaNova As No_Nota")
        sbSQL.AppendLine("      ,Cd_Veiculo")
        sbSQL.AppendLine("      ,Dt_Emissao")
        sbSQL.AppendLine("      ,Dt_Vencimento")
        sbSQL.AppendLine("      ,No_Km")
        sbSQL.AppendLine("      ,Vl_Total")
        sbSQL.AppendLine("      ,Vl_TotalLiquido")
        sbSQL.AppendLine("      ,Cd_ContaAReceber")
        sbSQL.AppendLine("      ,Cd_Caixa")
        sbSQL.AppendLine("      ,Nm_IdCliente")
        sbSQL.AppendLine("      ,Hr_Emissao")
        sbSQL.AppendLine("      ,Vl_TotProd")
        sbSQL.AppendLine("      ,Vl_BasCalIcms")
        sbSQL.AppendLine("      ,Vl_Icms")
        sbSQL.AppendLine("      ,Vl_TotSer")
        sbSQL.AppendLine("      ,Vl_BasCalIss")
        sbSQL.AppendLine("      ,Vl_Iss")
        sbSQL.AppendLine("      ,Tx_Iss")
        sbSQL.AppendLine("      ,Cd_Cfop")
        sbSQL.AppendLine("      ,Vl_IssRetido")
        sbSQL.AppendLine("      ,No_CupomFinal")
        sbSQL.AppendLine("      ,Cd_Operacao")
        sbSQL.AppendLine("      ,Vl_Isentas")
        sbSQL.AppendLine("      ,Vl_SubTrib")
        sbSQL.AppendLine("      ,Fl_NfServicosDeCupom")
        sbSQL.AppendLine("      ,Fl_FatVariosCupons")
        sbSQL.AppendLine("      ,Fl_FatUnicoCupom")
        sbSQL.AppendLine("      ,Vl_IcmsST")
        sbSQL.AppendLine("      ,Vl_IPI")
        sbSQL.AppendLine("      ,@Cd_SequencialNota As Cd_SequencialNota")
        sbSQL.AppendLine("      ,Cd_TipoNF")
        sbSQL.AppendLine("      ,Vl_BasCalIcmsST")
        sbSQL.AppendLine("      ,Cd_Transportador")
        sbSQL.AppendLine("      ,Ic_Concluido")
        sbSQL.AppendLine("      ,Ic_Cancelada")
        sbSQL.AppendLine("      ,Vl_OutrasDespesas")
        sbSQL.AppendLine("      ,Vl_IcmsStAnterior")
        sbSQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        sbSQL.AppendLine("      ,Ic_DestacadoIcmsST")
        sbSQL.AppendLine("      ,Vl_Frete")
        sbSQL.AppendLine("      ,Cd_Pessoa")
        sbSQL.AppendLine("      ,0 As No_StatusNFe")
        sbSQL.AppendLine("      ,NULL As Ds_ChaveNfe")
        sbSQL.AppendLine("      ,NULL As Ds_ProtocoloNfe")
        sbSQL.AppendLine("      ,Dt_Saida")
        sbSQL.AppendLine("      ,NULL As Ds_ProtocoloCancelamento")
        sbSQL.AppendLine("      ,Ds_LoteSefaz")
        sbSQL.AppendLine("      ,Nm_Observacao")
        sbSQL.AppendLine("      ,Vl_Seguro")
        sbSQL.AppendLine("      ,Vl_Desconto")
        sbSQL.AppendLine("      ,Vl_Acrescimo")
        sbSQL.AppendLine("      ,No_ChecksumPAF")
        sbSQL.AppendLine("      ,Ic_Sincronizado")
        sbSQL.AppendLine("      ,No_Atualizacao")
        sbSQL.AppendLine("      ,No_BDFezAtualizacao")
        sbSQL.AppendLine("      ,'A NFC-e foi feita no modo Off-Line' As Ds_MotivoRejeicao")
        sbSQL.AppendLine("      ,Ds_ImpostoIBPT")
        sbSQL.AppendLine("      ,Ds_ChaveNfeOrigem")
        sbSQL.AppendLine("      ,Cd_CartaoFidelidade")
        sbSQL.AppendLine("      ,Cd_TipoVenda")
        sbSQL.AppendLine("      ,Cd_Vendedor")
        sbSQL.AppendLine("      ,Id_Empenho")
        sbSQL.AppendLine("      ,DateAdd(Hour,1,GetDate()) As Dt_LimiteTransmissaoNf")
        sbSQL.AppendLine("      ,NULL Ds_XML")
        sbSQL.AppendLine("      ,Dt_Faturamento")
        sbSQL.AppendLine("      ,Ds_SerieComputador")
        sbSQL.AppendLine("      ,Ic_Faturado")
        sbSQL.AppendLine("      ,Cd_CaixaOrigem")
        sbSQL.AppendLine("      ,No_AndamentoVenda")
        sbSQL.AppendLine("      ,Ic_ConcluidoVenda")
        sbSQL.AppendLine("      ,Ic_FazerEntrega")
        sbSQL.AppendLine("      ,No_AndamentoEntrega")
        sbSQL.AppendLine("      ,No_SenhaChamadaCliente")
        sbSQL.AppendLine("      ,Vl_Entrega")
        sbSQL.AppendLine("      ,Tx_Desconto")
        sbSQL.AppendLine("      ,Ic_ParaViagem")
        sbSQL.AppendLine("      ,No_TipoPessoa")
        sbSQL.AppendLine("      ,Ds_MesAnoReferencia")
        sbSQL.AppendLine("      ,Dt_EfetuadoFaturamento")
        sbSQL.AppendLine("      ,No_KmAnterior")
        sbSQL.AppendLine("      ,Qt_MediaKmPorLitro")
        sbSQL.AppendLine("      ,Qt_KmRodado")
        sbSQL.AppendLine("      ,No_Requisicao")
        sbSQL.AppendLine("      ,Nm_Motorista")
        sbSQL.AppendLine("      ,Ds_Pedido")
        sbSQL.AppendLine("      ,Nm_Computador")
        sbSQL.AppendLine("      ,No_ModalidadeDoFrete")
        sbSQL.AppendLine("      ,Ds_EspecieDoVolumeTransportado")
        sbSQL.AppendLine("      ,Qt_VolumeTransportado")
        sbSQL.AppendLine("      ,Qt_PesoLiquido")
        sbSQL.AppendLine("      ,Qt_PesoBruto")
        sbSQL.AppendLine("FROM   NotaSaida")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And No_Nota = @NoNota")

        sbSQL.AppendLine("")
        ' Items are copied one-for-one with their original No_Item values. Only No_Nota changes,
        ' so each copied item keeps its position and all its tax values.
        sbSQL.AppendLine("INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria,No_Nota,Cd_TipoNF,No_Item,Cd_Produto,Qt_Unidade,Vl_UnitVenda,No_SitTributaria")
        sbSQL.AppendLine("                           ,Tx_Icms,Cd_CfopItem,Cd_CompCFOP,Tx_BaseCalculo,No_TribIcms,Vl_IcmsStAnterior,Vl_BaseCalculoIcmsStAnterior")
        sbSQL.AppendLine("                           ,Cd_Abastecimento,Vl_BCPis,Vl_BCCofins,Vl_BCIcmsItem,Vl_IcmsItem,Vl_BCIcmsSTItem,Vl_IcmsSTItem")
        sbSQL.AppendLine("                           ,Vl_DescontoItem,Vl_AcrescimoItem,Vl_IPIItem,Tx_IPIItem,Vl_UnitTabela,No_ChecksumPAF,Ic_Sincronizado")
        sbSQL.AppendLine("                           ,No_Atualizacao,No_CstPisCofins,No_NaturezaReceita,No_BDFezAtualizacao,Vl_OutrasDespesasItem")
        sbSQL.AppendLine("                           ,Tx_AliquotaFederal,Tx_AliquotaEstadual,Tx_AliquotaMunicipal,Cd_Kardex,Ds_Observacao")
        sbSQL.AppendLine("                           ,Vl_Comissao,Cd_TipoNFFaturamento,No_NotaFaturamento)")
        sbSQL.AppendLine("SELECT Cd_PessoaUsuaria")
        sbSQL.AppendLine("      ,@No_NotaNova As No_Nota")
        sbSQL.AppendLine("      ,Cd_TipoNF")
        sbSQL.AppendLine("      ,No_Item")
        sbSQL.AppendLine("      ,Cd_Produto")
        sbSQL.AppendLine("      ,Qt_Unidade")
        sbSQL.AppendLine("      ,Vl_UnitVenda")
        sbSQL.AppendLine("      ,No_SitTributaria")
        sbSQL.AppendLine("      ,Tx_Icms")
        sbSQL.AppendLine("      ,Cd_CfopItem")
        sbSQL.AppendLine("      ,Cd_CompCFOP")
        sbSQL.AppendLine("      ,Tx_BaseCalculo")
        sbSQL.AppendLine("      ,No_TribIcms")
        sbSQL.AppendLine("      ,Vl_IcmsStAnterior")
        sbSQL.AppendLine("      ,Vl_BaseCalculoIcmsStAnterior")
        sbSQL.AppendLine("      ,Cd_Abastecimento")
        sbSQL.AppendLine("      ,Vl_BCPis")
        sbSQL.AppendLine("      ,Vl_BCCofins")
        sbSQL.AppendLine("      ,Vl_BCIcmsItem")
        sbSQL.AppendLine("      ,Vl_IcmsItem")
        sbSQL.AppendLine("      ,Vl_BCIcmsSTItem")
        sbSQL.AppendLine("      ,Vl_IcmsSTItem")
        sbSQL.AppendLine("      ,Vl_DescontoItem")
        sbSQL.AppendLine("      ,Vl_AcrescimoItem")
        sbSQL.AppendLine("      ,Vl_IPIItem")
        sbSQL.AppendLine("      ,Tx_IPIItem")
        sbSQL.AppendLine("      ,Vl_UnitTabela")
        sbSQL.AppendLine("      ,No_ChecksumPAF")
        sbSQL.AppendLine("      ,Ic_Sincronizado")
        sbSQL.AppendLine("      ,No_Atualizacao")
        sbSQL.AppendLine("      ,No_CstPisCofins")
        sbSQL.AppendLine("      ,No_NaturezaReceita")
        sbSQL.AppendLine("      ,No_BDFezAtualizacao")
        sbSQL.AppendLine("      ,Vl_OutrasDespesasItem")
        sbSQL.AppendLine("      ,Tx_AliquotaFederal")
        sbSQL.AppendLine("      ,Tx_AliquotaEstadual")
        sbSQL.AppendLine("      ,Tx_AliquotaMunicipal")
        sbSQL.AppendLine("      ,Cd_Kardex")
        sbSQL.AppendLine("      ,Ds_Observacao")
        sbSQL.AppendLine("      ,Vl_Comissao")
        sbSQL.AppendLine("      ,Cd_TipoNFFaturamento")
        sbSQL.AppendLine("      ,No_NotaFaturamento")
        sbSQL.AppendLine("FROM   ItemNotaSaida ")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And No_Nota = @NoNota")


        sbSQL.AppendLine("")
        ' The original invoice records the new number in Ds_ChaveDaNotaSubstituta and gets the
        ' replaced-by-substitution status. The enum value is appended after the line break, so it
        ' begins the next line of the script, directly ahead of the WHERE text.
        sbSQL.AppendLine("UPDATE NotaSaida ")
        sbSQL.AppendLine("SET    Ds_ChaveDaNotaSubstituta = @No_NotaNova")
        sbSQL.AppendLine("      ,No_StatusNFe =").Append(EnumStatusNFe.NFeCanceladaPorSubstituicao)
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And No_Nota = @NoNota")

        sbSQL.AppendLine("")
        ' This step runs after the item copy, so the fueling and Kardex links now exist only on
        ' the copied items. Running it before the copy would strip them from the copy as well.
        sbSQL.AppendLine("UPDATE ItemNotaSaida ")
        sbSQL.AppendLine("SET    Cd_Abastecimento = NULL")
        sbSQL.AppendLine("      ,Cd_Kardex = NULL")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And No_Nota = @NoNota")

        sbSQL.AppendLine("")
        ' Receipt links are moved from the old number to the new one, so the payments follow the
        ' replacement invoice.
        sbSQL.AppendLine("UPDATE RecebimentoNotaSaida ")
        sbSQL.AppendLine("SET    No_Nota = @No_NotaNova")
        sbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And No_Nota = @NoNota")

        sbSQL.AppendLine("")
        sbSQL.AppendLine("IF OBJECT_ID('tempdb..#NoNota') IS NOT NULL")
        sbSQL.AppendLine("DROP TABLE #NoNota")
        sbSQL.AppendLine("")
        ' On success the script's result set is a single No_Nota column holding the new number.
        sbSQL.AppendLine("Select @No_NotaNova As No_Nota")
        sbSQL.AppendLine("")
        sbSQL.AppendLine("COMMIT TRANSACTION -- Efetivando alterações na base")
        sbSQL.AppendLine("END TRY ")
        ' On failure the script instead returns a single MensagemdeErro column holding the error
        ' text and error number joined by ' ; '. The caller can tell the two outcomes apart by the
        ' column it receives.
        sbSQL.AppendLine("BEGIN CATCH")
        sbSQL.AppendLine("    ROLLBACK TRANSACTION -- Desfazendo as alterações na base")
        sbSQL.AppendLine("    SELECT")
        sbSQL.AppendLine("    ERROR_MESSAGE() + ' ; ' + Convert(Varchar,ERROR_NUMBER()) AS MensagemdeErro")
        sbSQL.AppendLine("END CATCH")
        sbSQL.AppendLine("")

        Return sbSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns a script that lists the card receipts of one user on one calendar day, shaped as
    ''' sale rows. Each receipt row appears once for every invoice it is linked to through
    ''' RecebimentoNotaSaida. Because all joins are inner joins, only receipts whose receipt type
    ''' has a card brand with an administrator are included.
    ''' </summary>
    Friend Shared Function _consultarVendaCartaoSQL() As String
        Dim sbSQL As New System.Text.StringBuilder()

        sbSQL.AppendLine("SELECT BandeiraCartao.No_BandeiraNaConciliadoraCartao As Produto,")
        sbSQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao As DescricaoTipoProduto,")
        sbSQL.AppendLine("       Recebimento.Ds_Autorizacao  As CodigoAutorizacao,")
        sbSQL.AppendLine("       Recebimento.No_Recebimento As IdentificadorPagamento,")
        sbSQL.AppendLine("       Recebimento.Dt_Recebimento As DataVenda,")
        sbSQL.AppendLine("       Recebimento.Dt_Recebimento As DataVencimento,")
        ' The receipt value fills gross, net and total alike, and fee and installment fields are
        ' the fixed text '0'. No fee or installment split is computed here.
        sbSQL.AppendLine("       Recebimento.Vl_Recebimento As ValorVendaParcela,")
        sbSQL.AppendLine("       Recebimento.Vl_Recebimento As ValorLiquidoParcela,")
        sbSQL.AppendLine("       Recebimento.Vl_Recebimento As TotalVenda,")
        sbSQL.AppendLine("       '0' As Taxa,")
        sbSQL.AppendLine("       '0' As Parcela,")
        sbSQL.AppendLine("       '0' As TotalDeParcelas,")
        sbSQL.AppendLine("       Recebimento.Nm_IdDocumentoRec As NSU,")
        sbSQL.AppendLine("       '' As TID,")
        sbSQL.AppendLine("       '' As Terminal,")
        ' A NULL Ic_TransacaoTEF counts as 0, which gives '1'/'POS'. A value of 1 gives
        ' '2'/'PDV-TEF'. Any other value falls through the CASE and yields NULL.
        sbSQL.AppendLine("       Case IsNull(Recebimento.Ic_TransacaoTEF, 0) When 0 Then '1'")
        sbSQL.AppendLine("       " & vbTab & "                                           When 1 then '2'")
        sbSQL.AppendLine("       End As MeioCaptura,")
        sbSQL.AppendLine("       Case IsNull(Recebimento.Ic_TransacaoTEF, 0) When 0 Then 'POS'")
        sbSQL.AppendLine("       " & vbTab & "                                           When 1 then 'PDV-TEF'")
        sbSQL.AppendLine("       End As DsMeioCaptura,")
        sbSQL.AppendLine("       AdministradoraCartao.No_AdquirenteNaConciliadoraCartao As Operadora,")
        sbSQL.AppendLine("       '' As Modalidade")
        sbSQL.AppendLine("FROM   NotaSaida")
        sbSQL.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSQL.AppendLine(vbTab & "              And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSQL.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        sbSQL.AppendLine(vbTab & "   INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sbSQL.AppendLine(vbTab & "              And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sbSQL.AppendLine(vbTab & "   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sbSQL.AppendLine(vbTab & "              And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sbSQL.AppendLine(vbTab & "   INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        sbSQL.AppendLine(vbTab & "              And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        ' The administrator is matched by Cd_AdministradoraCartao alone, without the user key used
        ' on the other joins.
        sbSQL.AppendLine(vbTab & "   INNER JOIN AdministradoraCartao ON AdministradoraCartao.Cd_AdministradoraCartao = BandeiraCartao.Cd_AdministradoraCartao")
        sbSQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time of day, so every receipt on the calendar day
        ' @DtEmissao matches, whatever its hour.
        sbSQL.AppendLine("       And Convert(Date,Recebimento.Dt_Recebimento) = @DtEmissao")
        sbSQL.AppendLine("")

        Return sbSQL.ToString()
    End Function


    ''' <summary>
    ''' Returns a script that copies Cd_Pessoa into Cd_Destinatario on the same row for the one
    ''' invoice given by user, type and number. If Cd_Pessoa is NULL, the recipient becomes NULL.
    ''' </summary>
    Friend Shared Function _atualizarDestinatarioComValorQueEstaEmCdPessoaSQL() As String
        Dim sbSQL As New System.Text.StringBuilder()

        sbSQL.AppendLine("UPDATE NotaSaida")
        sbSQL.AppendLine("SET    Cd_Destinatario = Cd_Pessoa")
        sbSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("      AND NotaSaida.Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("      AND NotaSaida.No_Nota = @NoNota")
        sbSQL.AppendLine("")

        Return sbSQL.ToString()
    End Function

    Friend Shared Function _consultaSeExisteVendaPentendeSQL() As String
        Dim sbSQL As New System.Text.StringBuilder()

        sbSQL.AppendLine("Select No_Nota ")
        sbSQL.AppendLine("FROM   NotaSaida")
        sbSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        sbSQL.AppendLine("       And NotaSaida.Cd_TipoNF =@CdTipoNF")
        sbSQL.AppendLine("       And NotaSaida.Ds_SerieComputador =@DsSerieComputador")
        sbSQL.AppendLine("       And NotaSaida.Nm_Computador =@NmComputador")
        ' The three stage values are appended after each line break, and the closing parenthesis
        ' follows the last one. Together they form a single parenthesized OR over
        ' No_AndamentoVenda.
        sbSQL.AppendLine("       And (NotaSaida.No_AndamentoVenda =").Append(EnumAndamentoVenda.VendaEmitidaNFCe)
        sbSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(EnumAndamentoVenda.VendaSalvaNFCe)
        sbSQL.AppendLine("            Or NotaSaida.No_AndamentoVenda =").Append(EnumAndamentoVenda.VendaSalvaNFeParaFaturamentoPosterior).Append(")")
        sbSQL.AppendLine("       And NotaSaida.No_StatusNFe = ").Append(EnumStatusNFe.NFeEmProcessamento)
        sbSQL.AppendLine("       And Ds_XML Is NULL")
        ' Only numbers below @NoNota are returned, so the invoice being checked never reports
        ' itself as pending.
        sbSQL.AppendLine("       And No_Nota < @NoNota")
        sbSQL.AppendLine("")

        Return sbSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns a script that sums the receipt values of one invoice that have a matching
    ''' TransacaoTEF row. For example, receipts of 50 with TEF and 30 without give 50. IsNull
    ''' returns 0 when the invoice has no such receipts.
    ''' </summary>
    Friend Shared Function _verificaSeExisteValorRecebimentoTEFSQL() As String
        Dim sbSQL As New System.Text.StringBuilder()

        sbSQL.AppendLine("SELECT IsNull(Sum(Recebimento.Vl_Recebimento),0) As Vl_RecebimentoTEF")
        sbSQL.AppendLine("FROM   NotaSaida")
        sbSQL.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sbSQL.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        sbSQL.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        ' The inner join keeps only receipts with a TEF transaction. If a receipt has several
        ' TransacaoTEF rows, its value is added once per row.
        sbSQL.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sbSQL.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sbSQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbSQL.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sbSQL.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        sbSQL.AppendLine("")

        Return sbSQL.ToString()
    End Function

End Class
