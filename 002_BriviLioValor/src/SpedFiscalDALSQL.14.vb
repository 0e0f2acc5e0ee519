' Builds T-SQL batch text for a set of SpedFiscalDALSQL register queries, with one function per
' register, each returning its batch as a string. The caller must bind every @-parameter that a
' batch names before running it. The 1320 and 1600 batches stage rows in session temp tables and
' drop any leftover copy first, so a batch can run again on the same connection. The 1350 batch
' returns CdBomba, the key that the 1360 and 1370 batches filter on through @CdBomba. Only the
' 1600 builder reads runtime state, so it is the only one whose text can differ between calls.
Imports System.Text

Partial Friend Class SpedFiscalDALSQL

    Friend Shared Function _registroSped1320BSQL() As String
        Dim sql As New StringBuilder
        ' Drops leftovers from an earlier run on this connection first, because SELECT INTO fails
        ' when the target temp table already exists.
        sql.AppendLine("if object_id('tempdb..#BicosVendaDia') is not null")
        sql.AppendLine("   drop table #BicosVendaDia")
        sql.AppendLine("if object_id('tempdb..#SequenciaDoDia') is not null")
        sql.AppendLine("   drop table #SequenciaDoDia")
        ' Step one keeps one row per distinct user, tubulation, nozzle and product that had a fill
        ' ending on the date. Convert(Date, Dt_Termino) drops the time, so a fill ending at 23:59
        ' still counts for that day.
        sql.AppendLine("SELECT   Abastecimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Abastecimento.Cd_SisTubulacao,")
        sql.AppendLine("         Abastecimento.Cd_Bico,")
        sql.AppendLine("         Abastecimento.Cd_Produto")
        sql.AppendLine("INTO     #BicosVendaDia")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And Convert(Date,Abastecimento.Dt_Termino) = @DtMovimento")
        sql.AppendLine("	     And Abastecimento.Cd_SisTubulacao = @CdSisTubulacao")
        sql.AppendLine("GROUP BY Abastecimento.Cd_PessoaUsuaria,")
        sql.AppendLine("         Abastecimento.Cd_SisTubulacao,")
        sql.AppendLine("         Abastecimento.Cd_Bico,")
        sql.AppendLine("         Abastecimento.Cd_Produto")
        ' Step two records each encerrante sequence number that each of those nozzles used on the
        ' date. A nozzle whose counter sequence changed during the day gets two rows here, and so
        ' two result rows below.
        sql.AppendLine("SELECT   #BicosVendaDia.Cd_Bico,")
        sql.AppendLine("         #BicosVendaDia.Cd_Produto,")
        sql.AppendLine("		 Convert(Date,Abastecimento.Dt_Termino) As Dt_Abatecimento,")
        sql.AppendLine("		 Abastecimento.No_SequenciaDeEncerrante")
        sql.AppendLine("INTO     #SequenciaDoDia")
        sql.AppendLine("FROM     #BicosVendaDia")
        sql.AppendLine("         INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("                    And Abastecimento.Cd_Produto = #BicosVendaDia.Cd_Produto")
        sql.AppendLine("WHERE    Convert(Date,Abastecimento.Dt_Termino) = @DtMovimento")
        sql.AppendLine("GROUP BY #BicosVendaDia.Cd_Bico,")
        sql.AppendLine("         #BicosVendaDia.Cd_Produto,")
        sql.AppendLine("		 Convert(Date,Abastecimento.Dt_Termino),")
        sql.AppendLine("		 Abastecimento.No_SequenciaDeEncerrante")
        ' Empty discontinuity fields come back as 0 or '' rather than NULL, so a nozzle with no
        ' discontinuity still yields plain values.
        sql.AppendLine("SELECT   #BicosVendaDia.Cd_Bico As CdBico,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,0) As CdDescontinuidadeEncerranteBico,")
        sql.AppendLine("		 IsNull(DescontinuidadeEncerranteBico.Ds_Motivo,'') As DsMotivo,")
        sql.AppendLine("		 IsNull(DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,'') As NmEmpresaFezManutencaoBomba,")
        sql.AppendLine("		 IsNull(DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,'') As CdCnpjEmpresaFezManutencaoBomba,")
        sql.AppendLine("		 IsNull(DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,'') As CdCpfTecnicoFezManutencaoBomba,")
        ' NoEncerranteFinal takes the closing reading of the latest origin-1 fill on the date for
        ' this nozzle and sequence. If there is none, it falls back to the earliest earlier fill's
        ' closing minus its litres, rounded to 3 places. For example, a closing of 1500.000 with
        ' 20.500 litres gives 1479.500.
        sql.AppendLine("		 IsNull((SELECT   TOP 1 ")
        sql.AppendLine("		                  Abastecimento.No_EncerranteFechamento")
        sql.AppendLine("		         FROM     Abastecimento")
        sql.AppendLine("		         WHERE    Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		                  And Abastecimento.Cd_SisTubulacao = #BicosVendaDia.Cd_SisTubulacao")
        sql.AppendLine("		         	      And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("						  And Abastecimento.Tp_OrigemRegistro = 1")
        ' IsNull maps a missing sequence row, left by the LEFT JOIN below, to sequence 0, so the
        ' subquery still has a concrete value to match.
        sql.AppendLine("						  And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		         	      And Convert(Date,Abastecimento.Dt_Termino) = @DtMovimento")
        sql.AppendLine("				 ORDER BY Abastecimento.Dt_Termino Desc),(SELECT   TOP 1 ")
        sql.AppendLine("		                                                           Round(Abastecimento.No_EncerranteFechamento - Abastecimento.Qt_Litros,3)")
        sql.AppendLine("		                                                  FROM     Abastecimento")
        sql.AppendLine("		                                                  WHERE    Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		                                                           And Abastecimento.Cd_SisTubulacao = #BicosVendaDia.Cd_SisTubulacao")
        sql.AppendLine("		                                                  	       And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("																   And Abastecimento.Tp_OrigemRegistro = 1")
        sql.AppendLine("				                                          	       And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		                                                  	       And Convert(Date,Abastecimento.Dt_Termino) < @DtMovimento")
        sql.AppendLine("				                                          ORDER BY Abastecimento.Dt_Termino)) As NoEncerranteFinal,")
        ' NoEncerranteInicial takes the closing reading of the last origin-1 fill before the date,
        ' which is where today's counting starts. If there is no earlier fill, it backs out the
        ' first fill on or after the date. For example, a first closing of 1000.250 with 30.250
        ' litres gives an opening of 970.000.
        sql.AppendLine("		 IsNull((SELECT   TOP 1 ")
        sql.AppendLine("		                  Abastecimento.No_EncerranteFechamento")
        sql.AppendLine("		         FROM     Abastecimento")
        sql.AppendLine("		         WHERE    Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		         	      And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("						  And Abastecimento.Tp_OrigemRegistro = 1")
        sql.AppendLine("						  And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		         	      And Convert(Date,Abastecimento.Dt_Termino) < @DtMovimento")
        sql.AppendLine("				 ORDER BY Abastecimento.Dt_Termino Desc),(SELECT   TOP 1 ")
        sql.AppendLine("		                                                           Round(Abastecimento.No_EncerranteFechamento - Abastecimento.Qt_Litros,3)")
        sql.AppendLine("		                                                  FROM     Abastecimento")
        sql.AppendLine("		                                                  WHERE    Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		                                                           And Abastecimento.Cd_SisTubulacao = #BicosVendaDia.Cd_SisTubulacao")
        sql.AppendLine("		                                                  	       And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("																   And Abastecimento.Tp_OrigemRegistro = 1")
        sql.AppendLine("				                                          	       And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		                                                  	       And Convert(Date,Abastecimento.Dt_Termino) >= @DtMovimento")
        sql.AppendLine("				                                          ORDER BY Abastecimento.Dt_Termino)) As NoEncerranteInicial,")
        ' QtAfericao adds the litres of the day's fills whose Ic_Afericao is set. NULL counts as 0
        ' through IsNull, and the outer IsNull returns 0 rather than NULL when no row matches.
        sql.AppendLine("		 IsNull((SELECT Sum(Abastecimento.Qt_Litros)")
        sql.AppendLine("		         FROM   Abastecimento")
        sql.AppendLine("		         WHERE  Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		                And Abastecimento.Cd_SisTubulacao = #BicosVendaDia.Cd_SisTubulacao")
        sql.AppendLine("		         	    And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("						And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		         	    And Convert(Date,Abastecimento.Dt_Termino) = @DtMovimento")
        sql.AppendLine("		         	    And IsNull(Abastecimento.Ic_Afericao,0) <> 0),0) As QtAfericao,")
        ' QtVenda is the complement of QtAfericao over the same nozzle, sequence and date. Each
        ' fill lands in exactly one of the two sums, so together they add up to the day's total
        ' litres for that sequence.
        sql.AppendLine("		 IsNull((SELECT Sum(Abastecimento.Qt_Litros)")
        sql.AppendLine("		         FROM   Abastecimento")
        sql.AppendLine("		         WHERE  Abastecimento.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		                And Abastecimento.Cd_SisTubulacao = #BicosVendaDia.Cd_SisTubulacao")
        sql.AppendLine("		         	    And Abastecimento.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("						And Abastecimento.No_SequenciaDeEncerrante = IsNull(#SequenciaDoDia.No_SequenciaDeEncerrante,0)")
        sql.AppendLine("		         	    And Convert(Date,Abastecimento.Dt_Termino) = @DtMovimento")
        sql.AppendLine("		         	    And IsNull(Abastecimento.Ic_Afericao,0) = 0),0) As QtVenda")
        ' Both joins are LEFT joins, so every nozzle from step one appears even without a sequence
        ' row or a discontinuity record.
        sql.AppendLine("FROM     #BicosVendaDia")
        sql.AppendLine("         LEFT JOIN  #SequenciaDoDia ON #SequenciaDoDia.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("		            And #SequenciaDoDia.Cd_Produto = #BicosVendaDia.Cd_Produto")
        ' A discontinuity matches only when its date equals the sequence row's day and its
        ' No_SequenciaDeEncerrantePosterior equals that row's sequence. The record therefore
        ' attaches to the sequence that follows the break.
        sql.AppendLine("         LEFT JOIN  DescontinuidadeEncerranteBico ON DescontinuidadeEncerranteBico.Cd_PessoaUsuaria = #BicosVendaDia.Cd_PessoaUsuaria")
        sql.AppendLine("		            And DescontinuidadeEncerranteBico.Cd_Bico = #BicosVendaDia.Cd_Bico")
        sql.AppendLine("					And Convert(Date,DescontinuidadeEncerranteBico.Dt_DescontinuidadeEncerranteBico) = #SequenciaDoDia.Dt_Abatecimento")
        sql.AppendLine("					And DescontinuidadeEncerranteBico.No_SequenciaDeEncerrantePosterior = #SequenciaDoDia.No_SequenciaDeEncerrante")
        ' Drops the temp tables again so they do not stay alive on a pooled connection after the
        ' final SELECT has produced its result.
        sql.AppendLine("if object_id('tempdb..#BicosVendaDia') is not null")
        sql.AppendLine("   drop table #BicosVendaDia")
        sql.AppendLine("if object_id('tempdb..#SequenciaDoDia') is not null")
        sql.AppendLine("   drop table #SequenciaDoDia")
        Return sql.ToString
    End Function

    Friend Shared Function _registroSped1350SQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT Distinct")
        sql.AppendLine("       Bomba.Cd_Bomba as CdBomba, ")
        sql.AppendLine("       Bomba.Ds_SerieBomba as DsSerieBomba, ")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba as NmFabricanteBomba, ")
        sql.AppendLine("       ModeloBomba.Ds_ModeloBomba as DsModeloBomba, ")
        sql.AppendLine("       ModeloBomba.No_TipoBomba as NoTipoBomba")
        sql.AppendLine("FROM   Bomba")
        ' LEFT joins keep a pump that has no model or manufacturer; those columns then come back
        ' as NULL instead of the pump being dropped.
        sql.AppendLine("       LEFT JOIN ModeloBomba On ModeloBomba.Cd_ModeloBomba = Bomba.Cd_ModeloBomba")
        sql.AppendLine("       LEFT JOIN FabricanteBomba On FabricanteBomba.Cd_FabricanteBomba = ModeloBomba.Cd_FabricanteBomba")
        sql.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        Return sql.ToString
    End Function

    Friend Shared Function _registroSped1360SQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT Distinct")
        sql.AppendLine("       LacreBomba.Ds_LacreBomba as DsLacreBomba, ")
        sql.AppendLine("       LacreBomba.Dt_AplicacaoLacreBomba as DtAplicacaoLacreBomba")
        sql.AppendLine("FROM   Bomba")
        ' The INNER JOIN means a pump with no seals returns no rows at all. DISTINCT collapses
        ' repeated description and date pairs.
        sql.AppendLine("       INNER JOIN LacreBomba ON LacreBomba.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        sql.AppendLine("                  And LacreBomba.Cd_Bomba = Bomba.Cd_Bomba")
        sql.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And Bomba.Cd_Bomba = @CdBomba")
        Return sql.ToString
    End Function

    Friend Shared Function _registroSped1370SQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT Bico.Cd_Bico as CdBico,")
        sql.AppendLine("       Bico.Cd_Produto as CdProduto,")
        ' NoTanque is the smallest tank number on the nozzle's tubulation for the same user. It is
        ' NULL when the tubulation has no tank.
        sql.AppendLine("       (SELECT MIN(Tanque.No_Tanque)")
        sql.AppendLine("        FROM   Tanque")
        sql.AppendLine("        WHERE  Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("               And Cd_SisTubulacao = Bico.Cd_SisTubulacao) As NoTanque")
        sql.AppendLine("FROM   Bomba")
        sql.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Bico.Cd_Bomba = Bomba.Cd_Bomba")
        sql.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And Bomba.Cd_Bomba = @CdBomba")
        ' Only nozzles whose Ic_Ativo is non-zero are kept. A NULL Ic_Ativo also drops out,
        ' because NULL <> 0 is not true in SQL.
        sql.AppendLine("        And Bico.Ic_Ativo <> 0")
        Return sql.ToString
    End Function

    Public Function RegistroSpedPisCofins1500() As String

        Dim sql As New StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT No_AnoCredito,")
        sql.AppendLine("       No_MesCredito,")
        sql.AppendLine("       Vl_Credito,")
        sql.AppendLine("       Vl_CreditoExtemporaneo,")
        sql.AppendLine("       Vl_CreditoDisponivelParaUtilizacao,")
        sql.AppendLine("       Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        sql.AppendLine("       Vl_CreditoDisponivelParaUtilizacao,")
        sql.AppendLine("       Vl_CreditoUtilizadoNessePeriodo,")
        sql.AppendLine("       Vl_CreditoPeriodoFuturo")
        sql.AppendLine("FROM   CreditoCofins")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And No_AnoApuracao = @NoAno")
        sql.AppendLine(" And No_MesApuracao = @NoMes")
        Return sql.ToString

    End Function

    Friend Shared Function _registroSped1600SQL() As String
        Dim qtTipoModoControleVendaCartao As Integer = Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao
        Dim sql As New StringBuilder
        ' Any mode other than 2 collects card receipts from coupons, from outgoing notes and from
        ' direct receipts. It then totals them per card administrator.
        If qtTipoModoControleVendaCartao <> 2 Then
            sql.AppendLine("If object_id('tempdb..#VendasCartao') is not null")
            sql.AppendLine("   drop table #VendasCartao")
            ' In this branch the temp table holds one row per administrator, receipt and card
            ' type, and every source below inserts in that shape.
            sql.AppendLine("CREATE TABLE #VendasCartao(")
            sql.AppendLine("       Cd_Pessoa int, ")
            sql.AppendLine("       No_Recebimento int, ")
            sql.AppendLine("       No_TipoBandeiraCartao int, ")
            sql.AppendLine("       Vl_Recebimento money)")
            ' Coupon receipts are dated by the coupon's Dt_Movimento and summed per administrator,
            ' receipt and card type.
            sql.AppendLine("INSERT INTO #VendasCartao")
            sql.AppendLine("SELECT   Pessoa.Cd_Pessoa,")
            sql.AppendLine("         Recebimento.No_Recebimento,")
            sql.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            sql.AppendLine("         Sum(Recebimento.Vl_Recebimento) As Vl_recebimento")
            sql.AppendLine("FROM     TipoRecebimento")
            sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            sql.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            sql.AppendLine("         INNER JOIN RecebimentoCupom On RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
            sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
            sql.AppendLine("                    And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
            sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
            sql.AppendLine("                    And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
            sql.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
            sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
            sql.AppendLine("         Recebimento.No_Recebimento,")
            sql.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao")
            ' Receipts linked to outgoing notes are dated by the note's emission date.
            ' Convert(Date, ...) drops the time so notes issued during @DtFinal still fall inside
            ' the range.
            sql.AppendLine("INSERT INTO #VendasCartao")
            sql.AppendLine("Select   Pessoa.Cd_Pessoa,")
            sql.AppendLine("         Recebimento.No_Recebimento,")
            sql.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            sql.AppendLine("         Sum(Recebimento.Vl_Recebimento) As Vl_Recebimento")
            sql.AppendLine("FROM     TipoRecebimento")
            sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            sql.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            sql.AppendLine("         INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
            sql.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
            sql.AppendLine("                    And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
            sql.AppendLine("                    And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
            sql.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
            sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
            sql.AppendLine("         Recebimento.No_Recebimento,")
            sql.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao")
            ' This source takes receipts straight from Recebimento, dated by Dt_Lancamento and
            ' limited to Tp_DocDebito 10. It inserts each receipt's own value without summing, and
            ' DISTINCT removes rows duplicated by the joins.
            sql.AppendLine("INSERT INTO #VendasCartao")
            sql.AppendLine("Select   Distinct")
            sql.AppendLine("         Pessoa.Cd_Pessoa,")
            sql.AppendLine("         Recebimento.No_Recebimento,")
            sql.AppendLine("         BandeiraCartao.No_TipoBandeiraCartao,")
            sql.AppendLine("         Recebimento.Vl_Recebimento")
            sql.AppendLine("FROM     TipoRecebimento")
            sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
            sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
            sql.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            sql.AppendLine("                    And Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            sql.AppendLine("WHERE    TipoRecebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("         And Recebimento.Dt_Lancamento Between  @DtInicio And @DtFinal")
            sql.AppendLine("         And Recebimento.Tp_DocDebito = 10")
            ' QtRegistroRetornado counts every staged row, not just the group's rows, so each
            ' output row repeats the same total.
            sql.AppendLine("Select   Distinct")
            sql.AppendLine("        (Select  Count(*) As QtRegistroRetornado")
            sql.AppendLine("         From    #VendasCartao) As QtRegistroRetornado,")
            sql.AppendLine("         #VendasCartao.Cd_Pessoa As CdPessoa,")
            ' Type 1 values add into VlCartaoDebito and type 2 into VlCartaoCredito. Any other
            ' type adds 0 to both but still counts in QtRegistroRetornado. For example, staged
            ' rows (5, type 1, 100) and (5, type 2, 40) give administrator 5 a debit of 100, a
            ' credit of 40 and a count of 2.
            sql.AppendLine("         Sum(Case When #VendasCartao.No_TipoBandeiraCartao = 1 Then #VendasCartao.Vl_Recebimento")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoDebito,")
            sql.AppendLine("         Sum(Case When #VendasCartao.No_TipoBandeiraCartao = 2 Then #VendasCartao.Vl_Recebimento")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoCredito")
            sql.AppendLine("FROM     #VendasCartao")
            sql.AppendLine("GROUP BY #VendasCartao.Cd_Pessoa")
        Else
            ' Mode 2 builds its totals from electronic sales summaries and card closings instead.
            ' Each source already sums per administrator before inserting.
            sql.AppendLine("If object_id('tempdb..#VendasCartao') is not null")
            sql.AppendLine("   drop table #VendasCartao")
            sql.AppendLine("")
            ' Here the temp table is already in output shape, one row per administrator with its
            ' debit and credit totals per source.
            sql.AppendLine("CREATE TABLE #VendasCartao(")
            sql.AppendLine("       CdPessoa int,")
            sql.AppendLine("       VlCartaoDebito money,")
            sql.AppendLine("       VlCartaoCredito money)")
            sql.AppendLine("")
            sql.AppendLine("    -- Extrato EDi")
            ' The EDI summaries reach BandeiraCartao through BandeiraCartaoContratoEDI, which maps
            ' the EDI administrator and flag codes to the user's own card flag.
            sql.AppendLine("INSERT INTO #VendasCartao ")
            sql.AppendLine("SELECT  Distinct        ")
            sql.AppendLine("         BandeiraCartao.Cd_AdministradoraCartao As CdPessoa,")
            sql.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 1 Then ResumoEletronicoCartaoEDI.Vl_Bruto")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoDebito,")
            sql.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 2 Then ResumoEletronicoCartaoEDI.Vl_Bruto")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoCredito")
            sql.AppendLine("FROM     ResumoEletronicoCartaoEDI")
            sql.AppendLine("         INNER JOIN  BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
            sql.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
            sql.AppendLine("		 INNER JOIN  BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = BandeiraCartaoContratoEDI.Cd_BandeiraCartao		 ")
            sql.AppendLine("WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            sql.AppendLine("         And ResumoEletronicoCartaoEDI.Dt_ResumoVenda Between @DtInicio And @DtFinal")
            ' Only summaries with No_TipoResumoVenda 1 count, and those with Ic_Duplicado equal to
            ' 1 are left out. A NULL Ic_Duplicado is excluded as well, since NULL <> 1 is not
            ' true.
            sql.AppendLine("         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
            sql.AppendLine("		 And ResumoEletronicoCartaoEDI.Ic_Duplicado <> 1")
            sql.AppendLine("		 --And BandeiraCartao.No_TipoBandeiraCartao = 1")
            sql.AppendLine("GROUP BY BandeiraCartao.Cd_AdministradoraCartao")
            sql.AppendLine("")
            sql.AppendLine("-- Fechamennto Cartao")
            ' Card closings are dated by Dt_FechamentoCartao and take the administrator from the
            ' closing itself rather than from the card flag.
            sql.AppendLine("INSERT INTO #VendasCartao ")
            sql.AppendLine("Select   Distinct")
            sql.AppendLine("         Pessoa.Cd_Pessoa As CdPessoa,")
            sql.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 1 Then ParcelaFechamentoCartaoBandeira.Vl_Venda")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoDebito,")
            sql.AppendLine("         Sum(Case When BandeiraCartao.No_TipoBandeiraCartao = 2 Then ParcelaFechamentoCartaoBandeira.Vl_Venda")
            sql.AppendLine("                  Else 0")
            sql.AppendLine("             End) As VlCartaoCredito")
            sql.AppendLine("FROM     FechamentoCartao")
            sql.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira On ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
            sql.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
            sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
            sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
            sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
            sql.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("         And FechamentoCartao.Dt_FechamentoCartao Between  @DtInicio And @DtFinal")
            sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa")
            sql.AppendLine("")
            ' The outer SUM merges each administrator's EDI row with its closing row. For example,
            ' EDI (7, 300, 0) plus closing (7, 50, 20) returns (7, 350, 20).
            sql.AppendLine("SELECT Distinct")
            sql.AppendLine("         CdPessoa,")
            sql.AppendLine("		 SUM(VlCartaoDebito) As VlCartaoDebito,")
            sql.AppendLine("		 SUM(VlCartaoCredito) As VlCartaoCredito")
            sql.AppendLine("FROM   #VendasCartao")
            sql.AppendLine("GROUP BY CdPessoa")
        End If
        Return sql.ToString
    End Function

End Class
