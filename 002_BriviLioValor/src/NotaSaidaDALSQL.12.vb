' Builds T-SQL text for exporting a sale note's movements to an integration layout: cash supplies,
' credit sales as cash entries, card receipts, a receivable duplicate and item remittance rows.
' Each shared function only assembles and returns a string with StringBuilder. Whoever executes
' that string must bind its named parameters: @CdPessoaUsuaria with @NoRecebimento, or with
' @CdTipoNF and @NoNota, and for remittance also @Nmtabela, @NmCampoChave and @CdTipoKardex. The
' four note-based queries share one status filter. The credit, card and receivable queries repeat
' the same NROPEDIDO and CHAVE expressions word for word, so a format change made in one copy
' makes that query's keys differ from the others'.
Imports System.Text

Partial Friend Class NotaSaidaDALSQL

#Region " SQL INTEGRAÇÃO "

#Region " CAIXA "

 Friend Shared Function _consultarCaixaSuprimentoSQL()
   Dim SQL As New StringBuilder

   SQL.AppendLine("SELECT  TipoNF.Ds_Serie As NROPDV,--Numero do ECF")
   SQL.AppendLine("        Recebimento.Dt_Recebimento As DATA,--Data da ECF")
   SQL.AppendLine("        NULL As CODOPERADORA,")
   ' NROPEDIDO joins the series left-padded to two characters, the date in style 3 (dd/mm/yy)
   ' without slashes, and the time in style 108 (hh:mi:ss) without colons. Series '5' becomes
   ' '05', followed by six date digits and six time digits, 14 characters in all. A series longer
   ' than two characters gives REPLICATE a negative count, which returns NULL and makes the whole
   ' key NULL.
   SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("        Replace(Convert(Varchar,Recebimento.Dt_Recebimento,3),'/','') +")
   ' Here the time part comes from Dt_Recebimento itself, so a value stored without a time of day
   ' yields 000000. The note queries read their time from the separate Hr_Emissao column instead.
   SQL.AppendLine("        Replace(Convert(Varchar,Recebimento.Dt_Recebimento,108),':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
   SQL.AppendLine("        'SUPRIMENTO' As OPERACAO,	--Forma de recebimento envida para impressora")
   SQL.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
   SQL.AppendLine("        Recebimento.Vl_Recebimento  As VALOR,	--Valor da forma  de recebimento")
   SQL.AppendLine("        0 As TROCO,")
   SQL.AppendLine("        0 As COO,")
   SQL.AppendLine("        1 As GNF,")
   SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
   SQL.AppendLine("        NULL As GT")
   SQL.AppendLine("FROM    Recebimento")
   SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
   ' The TipoNF row is fixed to code 104 rather than taken from a parameter. AppendLine ends the
   ' line after '=', and the number lands at the start of the next line.
   SQL.AppendLine("                         And TipoNF.Cd_TipoNF =").Append(104)
   SQL.AppendLine("Where   Recebimento.Cd_PessoaUsuaria =@CdPessoaUsuaria")
   SQL.AppendLine("        And Recebimento.No_Recebimento =@NoRecebimento")
   SQL.AppendLine("        And Recebimento.Ic_Suprimento = 1")

   Return SQL.ToString

 End Function

 Friend Shared Function _consultarCaixaVendaACreditoSQL()
   Dim SQL As New StringBuilder

   SQL.AppendLine("SELECT  TipoNF.Ds_Serie As NROPDV,--Numero do ECF")
   SQL.AppendLine("        NotaSaida.Dt_Emissao As DATA,--Data da ECF")
   ' The operator code is reached through Caixa.Cd_Funcionario. Caixa and this PessoaIntegracao
   ' are both left joins, so a note with no matching till or an unmapped cashier still returns a
   ' row, with CODOPERADORA NULL.
   SQL.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADORA,")
   SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("        Replace(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
   ' Hr_Emissao is converted to time before style 108 so it comes out as hh:mi:ss. Stripped of
   ' colons it gives hhmmss, the same layout as the other NROPEDIDO copies.
   SQL.AppendLine("        Replace(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,	--ecf + dia + mês + ano + hora + minuto + segundo")
   SQL.AppendLine("        'VENDAS A PRAZO' As OPERACAO,	--Forma de recebimento envida para impressora")
   SQL.AppendLine("        'C' As DEBITO_CREDITO,	--C para Credito D para debito")
   SQL.AppendLine("        NotaSaida.Vl_Total As VALOR,	--Valor da forma  de recebimento")
   SQL.AppendLine("        NULL  As TROCO,")
   SQL.AppendLine("        NotaSaida.No_Nota  As COO,")
   SQL.AppendLine("        1 As GNF,")
   SQL.AppendLine("        ParametroIntegracao.Id_Empresa  As IDEMPRESA,	--o que esta no parametro")
   SQL.AppendLine("        NULL As GT,	--opcional")
   ' CHAVE identifies the till session: the padded series, the opening date as ddmmyy, and
   ' Hr_Abertura with colons removed. Under the default NULL concatenation setting, a note without
   ' a matching Caixa row gets a NULL CHAVE.
   SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
   SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
   SQL.AppendLine("FROM    NotaSaida --CaixaVenda")
   SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                         And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
   SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   ' EmpresaUsuaria supplies no column here; as an inner join it only drops the note when the user
   ' has no such row.
   SQL.AppendLine("        INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ParametroIntegracao.Cd_PessoaUsuaria")
   SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("            		     And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
   ' Only notes whose sale type is 12 qualify, so for any other note this query returns no rows.
   SQL.AppendLine("Where   NotaSaida.Cd_TipoVenda  = ").Append(12)
   SQL.AppendLine("        And NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
   SQL.AppendLine("        And NotaSaida.Cd_TipoNF=@CdTipoNF")
   SQL.AppendLine("        And NotaSaida.No_Nota=@NoNota")
   ' The status filter accepts only 1 or 4. AppendLine("") puts the line break between the two
   ' conditions. The string ends on the closing parenthesis with no trailing newline, so any text
   ' appended later needs its own separator.
   SQL.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
   SQL.AppendLine("")
   SQL.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")
   Return SQL.ToString

 End Function

#End Region

#Region " CARTÃO "

 ''' <summary>
 ''' Builds the card export query. It returns one row per VendaCartao installment of each receipt
 ''' linked to the note through RecebimentoNotaSaida, carrying the receipt value, installment
 ''' number, payment integration codes and TEF details.
 ''' </summary>
 Friend Shared Function _consultarCartaoSQL() As String
   Dim SQL As New StringBuilder

   SQL.AppendLine("SELECT 	NotaSaida.No_Nota As NROCUPOM, --COO")
   ' VALOR is the whole receipt amount, repeated on every installment row of that receipt. A
   ' receipt with three VendaCartao rows shows the same value three times.
   SQL.AppendLine("        Recebimento.Vl_Recebimento As VALOR,	--Valor do recebimento")
   SQL.AppendLine("        VendaCartao.No_Parcela As NROPARCELA, ")
   SQL.AppendLine("        ParametroIntegracao.Id_Empresa As IDEMPRESA,")
   SQL.AppendLine("        Convert(Date,NotaSaida.Dt_Emissao) As DTVENDA,")
   SQL.AppendLine("        Replicate('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("        Replace(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
   SQL.AppendLine("        Replace(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,--ecf + dia + mês + ano + hora + minuto + segundo")
   SQL.AppendLine("        TipoRecebimentoIntegracao.Cd_Operadora As CODOPERADORA, ")
   SQL.AppendLine("        NULL As CODCX,")
   SQL.AppendLine("        'CONTA ORIGINADA DE VENDAS' As OBS,")
   SQL.AppendLine("        NULL As IDLOTE,")
   SQL.AppendLine("        NULL As DTBAIXA,")
   SQL.AppendLine("        'N' As LIBERADO,")
   SQL.AppendLine("        NULL As CODOPBX,")
   SQL.AppendLine("        PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADOR,")
   SQL.AppendLine("        TipoNF.Ds_Serie As CODPDV,")
   SQL.AppendLine("        TipoRecebimentoIntegracao.Cd_TipoRecebimentoIntegracao As IDPGTO,")
   ' The TEF fields come from a left join, so a card receipt without a TransacaoTEF row still
   ' appears, with OPERADORA, NSU and AUTORIZACAO NULL.
   SQL.AppendLine("        TransacaoTEF.Nm_Rede As OPERADORA,")
   SQL.AppendLine("        NULL As NROCARTAO,")
   SQL.AppendLine("        TransacaoTEF.No_Transacao As NSU,")
   SQL.AppendLine("        NULL As NSUHOST,")
   SQL.AppendLine("        TransacaoTEF.Ds_Autorizacao As  AUTORIZACAO,")
   SQL.AppendLine("        NULL As TipoCartao,")
   SQL.AppendLine("        NULL As TipoModalidade,")
   SQL.AppendLine("        NULL As CodRede,")
   SQL.AppendLine("        NULL As CodBandeira,")
   SQL.AppendLine("        NULL As  ModalidadeOperadora,")
   SQL.AppendLine("        REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("        REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
   SQL.AppendLine("        REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
   SQL.AppendLine("FROM    NotaSaida ---Cartao")
   SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                         And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
   SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("        LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
   SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("        		           And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario ")
   SQL.AppendLine("        INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("        		                        And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
   SQL.AppendLine("        		                        And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
   SQL.AppendLine("        INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("        		               And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
   SQL.AppendLine("	   INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("		                          AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
   ' Receipt types without a TipoRecebimentoIntegracao mapping are excluded, since that table
   ' supplies CODOPERADORA and IDPGTO.
   SQL.AppendLine("       INNER JOIN TipoRecebimentoIntegracao ON TipoRecebimentoIntegracao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("                                            AND TipoRecebimentoIntegracao.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
   ' BandeiraCartao is a left join, but the next inner join compares
   ' BandeiraCartao.Cd_AdministradoraCartao, which is NULL when no brand matched. Such receipts
   ' are therefore excluded, as are brands whose administrator has no PessoaIntegracao row.
   SQL.AppendLine("       LEFT  JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("                                 AND BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
   SQL.AppendLine("        INNER JOIN PessoaIntegracao As PessoaIntegracaoAdministradora ON PessoaIntegracaoAdministradora.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
   ' Receipts with no VendaCartao row drop out at this inner join, which limits the result to
   ' receipts that have card installments.
   SQL.AppendLine("        INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And VendaCartao.No_Recebimento = Recebimento.No_Recebimento")
   SQL.AppendLine("        LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
   ' Unlike the credit queries, there is no sale-type filter: any note in status 1 or 4 that has
   ' card receipts qualifies.
   SQL.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
   SQL.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
   SQL.AppendLine("       And NotaSaida.No_Nota = @NoNota")
   SQL.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
   SQL.AppendLine("")
   SQL.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")

   Return SQL.ToString
 End Function

#End Region

#Region "Contas à Receber "

 ''' <summary>
 ''' Builds a receivable query that issues a single duplicate per credit sale note: label 'DUP
 ''' 01/01' and NRODUP 1. VALOR is the full note total, the due date comes from
 ''' NotaSaida.Dt_Vencimento, and the interest rate from EmpresaUsuaria.Tx_Mora.
 ''' </summary>
 Friend Shared Function _consultarAReceberEnviaSQL() As String

   Dim SQL As New StringBuilder

   SQL.AppendLine("SELECT  'DUP 01/01' As DUPLICATA,")
   SQL.AppendLine("       	 NotaSaida.No_Nota As NROCUPOM,")
   SQL.AppendLine("       	 NULL As DOCNF,")
   SQL.AppendLine("       	'CONTA ORIGINADA DE VENDAS' As OBS,")
   SQL.AppendLine("       	 Convert(Date,NotaSaida.Dt_Emissao) As DTVENDA,")
   SQL.AppendLine("       	 FuncionarioVendedor.Cd_PessoaIntegracao As CODVENDEDOR,")
   SQL.AppendLine("       	 NULL As CODCOBRADOR,")
   SQL.AppendLine("         PessoaIntegracaoFuncionario.Cd_Operador As CODOPERADOR,")
   SQL.AppendLine("       	 PessoaIntegracao.Cd_PessoaIntegracao As CODPARCEIRO,")
   SQL.AppendLine("       	'N' As QUITADA,")
   ' LOGADO takes TOP 1 without ORDER BY, so when several users match the cashier, which name is
   ' returned is not fixed. With no Caixa row, Cd_Funcionario is NULL, the comparison never
   ' matches, and LOGADO is NULL.
   SQL.AppendLine("       	(SELECT TOP 1 Nm_Usuario FROM Usuario WHERE Usuario.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria And Usuario.Cd_Funcionario = Caixa.Cd_Funcionario) As LOGADO,")
   SQL.AppendLine("         REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("         Replace(Convert(Varchar,NotaSaida.Dt_Emissao,3),'/','') +")
   SQL.AppendLine("         Replace(Convert(CHAR,Convert(time,NotaSaida.Hr_Emissao),108),':','') As NROPEDIDO,")
   SQL.AppendLine("         ParametroIntegracao.Id_Empresa As CODEMPRESA,")
   SQL.AppendLine("         'SISTEMA' As GERADO,")
   SQL.AppendLine("         NotaSaida.Vl_Total As VALOR,")
   SQL.AppendLine("         EmpresaUsuaria.Tx_Mora As TXJUROS,")
   SQL.AppendLine("         NotaSaida.Dt_Vencimento As DTVENC,")
   SQL.AppendLine("         'DUPLICATA' As TIPODOC,")
   SQL.AppendLine("         1 As NRODUP,")
   SQL.AppendLine("         TipoNF.Ds_Serie As CODPDV,")
   ' IDPGTO is the credit-sale payment condition configured in ParametroIntegracao, not a value
   ' derived from the note.
   SQL.AppendLine("         ParametroIntegracao.Cd_CondPagVendaACredito As IDPGTO,")
   SQL.AppendLine("         REPLICATE('0', 2 - Len(Convert(Varchar,TipoNF.Ds_Serie))) + Convert(Varchar,TipoNF.Ds_Serie) +")
   SQL.AppendLine("         REPLACE(Convert(Varchar,Caixa.Dt_Abertura,3),'/','') +")
   SQL.AppendLine("         REPLACE(Caixa.Hr_Abertura,':','') As CHAVE")
   SQL.AppendLine("FROM     NotaSaida")
   SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                         And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
   SQL.AppendLine("         INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ParametroIntegracao.Cd_PessoaUsuaria")
   SQL.AppendLine("         LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("               		           And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
   SQL.AppendLine("         LEFT JOIN  PessoaIntegracao As PessoaIntegracaoFuncionario ON PessoaIntegracaoFuncionario.Cd_Pessoa = Caixa.Cd_Funcionario")
   SQL.AppendLine("         LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Pessoa")
   SQL.AppendLine("         LEFT JOIN  PessoaIntegracao As FuncionarioVendedor ON FuncionarioVendedor.Cd_Pessoa = NotaSaida.Cd_Vendedor")
   ' This uses the same sale-type 12 and status 1-or-4 filter and the same inner joins as the
   ' credit cash query, so both return rows for the same notes.
   SQL.AppendLine("Where    NotaSaida.Cd_TipoVenda  = ").Append(12)
   SQL.AppendLine("         And NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
   SQL.AppendLine("         And NotaSaida.Cd_TipoNF=@CdTipoNF")
   SQL.AppendLine("         And NotaSaida.No_Nota=@NoNota")
   SQL.Append("             And (NotaSaida.No_StatusNFe =").Append(1)
   SQL.AppendLine("")
   SQL.Append("                  Or NotaSaida.No_StatusNFe =").Append(4).Append(")")

   Return SQL.ToString

 End Function

#End Region

#Region " REMESA "

 Friend Shared Function _consultarRemesaSQL() As String
   Dim SQL As New StringBuilder

   SQL.AppendLine("SELECT")
   ' ID is the kardex code as text with '1' appended; Cd_Kardex 57 gives '571'. A NULL Cd_Kardex
   ' makes ID NULL.
   SQL.AppendLine("        Convert(Varchar,ItemNotaSaida.Cd_Kardex) + '1' As ID,	--Qualquer identificador único")
   SQL.AppendLine("        @Nmtabela As TABELA,	--Nome da tabela em questão")
   SQL.AppendLine("        @NmCampoChave As CAMPOCHAVE,	--Nome do campo da chave da tabela venda =  CodVendas")
   SQL.AppendLine("        ItemNotaSaida.Cd_Kardex As CHAVE,	--O valor que esta no campo CodVendas")
   ' GETDATE runs on the database server once per execution, so every row of one run carries the
   ' same server timestamp.
   SQL.AppendLine("        GetDATE() As Data,	--A data e hora que gerou a remesa")
   SQL.AppendLine("        Null As CODLOTE	")
   SQL.AppendLine("FROM    NotaSaida --Remesa")
   SQL.AppendLine("        INNER JOIN ParametroIntegracao ON ParametroIntegracao.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("        LEFT JOIN  Pessoa ON Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
   SQL.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
   SQL.AppendLine("                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
   SQL.AppendLine("        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
   ' The inner joins to Produto and GrupoTributacaoPIS drop items whose product or PIS group has
   ' no match, even though neither table supplies a column.
   SQL.AppendLine("        INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
   SQL.AppendLine("        LEFT  JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
   ' Estoque is matched by product, by movement date equal to the item's Dt_Emissao, and by
   ' @CdTipoKardex. That parameter must be bound even though no Estoque column is selected. Each
   ' additional matching Estoque row produces another copy of the item's row.
   SQL.AppendLine("        LEFT JOIN  Estoque ON Estoque.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And Estoque.Cd_Produto = ItemNotaSaida.Cd_Produto")
   SQL.AppendLine("                   And Estoque.Dt_Movimento = ItemNotaSaida.Dt_Emissao")
   SQL.AppendLine("                   And Estoque.Cd_TipoKardex = @CdTipoKardex")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao ON PessoaIntegracao.Cd_Pessoa = NotaSaida.Cd_Cliente")
   SQL.AppendLine("        LEFT JOIN  PessoaIntegracao As Funcionario ON Funcionario.Cd_Pessoa = NotaSaida.Cd_Vendedor ")
   SQL.AppendLine("        LEFT JOIN  ProdutoIntegracao ON ProdutoIntegracao.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
   SQL.AppendLine("                   And ProdutoIntegracao.Cd_Produto  = ItemNotaSaida.Cd_Produto")
   SQL.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
   SQL.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
   SQL.AppendLine("       And NotaSaida.No_Nota = @NoNota")
   ' This is the same status filter as the other note queries. There is no sale-type restriction,
   ' so items of any note type in status 1 or 4 are listed.
   SQL.Append("           And (NotaSaida.No_StatusNFe =").Append(1)
   SQL.AppendLine("")
   SQL.Append("                Or NotaSaida.No_StatusNFe =").Append(4).Append(")")
   Return SQL.ToString

 End Function

#End Region

#End Region

End Class
