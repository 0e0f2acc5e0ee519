' Builds the text of parameterized T‑SQL queries and returns it as strings; nothing here opens a
' connection or runs SQL, so the caller must bind every @ parameter a query names before running
' it. The queries total sales revenue by revenue-nature code from invoice items and receipt items,
' read monthly PIS and COFINS credit rows, and report fuel stock, nozzle meter readings, pumps,
' seals and nozzles. Each function builds its own StringBuilder, so there is no shared state and
' no required call order. Several parameters line up with columns returned by sibling queries,
' such as CdBomba with @CdBomba and CdProduto with @CdProduto.
Partial Friend Class SpedCofinsDALSQL

    Friend Shared Function _registroSpedM810SQL() As String
        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        ' A #temp table lasts for the whole connection session, so dropping it first lets the
        ' batch run again on a pooled or reused connection without Create Table failing because
        ' the table already exists.
        sqlTxt.AppendLine("If object_id('tempdb..#M810') is not NULL")
        sqlTxt.AppendLine("DROP TABLE #M810")
        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("Create Table #M810 (")
        sqlTxt.AppendLine("       No_NaturezaReceita int NULL,")
        sqlTxt.AppendLine("       Vl_Total Money NULL)")
        sqlTxt.AppendLine("")
        ' Invoice half: item totals from invoices of the given company in the date range,
        ' restricted by operation code and NF-e status and matching the CST parameter. Every INNER
        ' JOIN drops any item that lacks a matching header, type, product or PIS tax group row.
        sqlTxt.AppendLine("INSERT INTO #M810")
        sqlTxt.AppendLine("Select   ItemNotaSaida.No_NaturezaReceita,")
        ' Each line is rounded to cents before summing, so the total is the sum of rounded lines.
        ' For example, two items of 3 × 1.335 = 4.005 each round to 4.01 and give 8.02, where
        ' rounding the raw sum 8.010 would give 8.01.
        sqlTxt.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As VlTotal")
        sqlTxt.AppendLine("FROM     ItemNotaSaida")
        sqlTxt.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sqlTxt.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sqlTxt.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sqlTxt.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sqlTxt.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sqlTxt.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting the emission timestamp to Date drops its time part. An invoice issued at
        ' 23:59 on @DtFinal is therefore still counted by the inclusive BETWEEN.
        sqlTxt.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        sqlTxt.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
        sqlTxt.AppendLine("         And NotaSaida.No_StatusNFe In (1,4)")
        sqlTxt.AppendLine("         And ItemNotaSaida.No_CstPisCofins = @NoCstSaida")
        sqlTxt.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,5)")
        ' Grouping also by operation code can give several rows for the same revenue nature. The
        ' final SELECT groups again, so these merge into one total per nature.
        sqlTxt.AppendLine("GROUP BY NotaSaida.Cd_Operacao,")
        sqlTxt.AppendLine("         ItemNotaSaida.No_NaturezaReceita")
        sqlTxt.AppendLine("")
        ' Receipt half: the same nature and CST filters, but the period is tested on Dt_Movimento
        ' rather than on the emission date.
        sqlTxt.AppendLine("INSERT INTO #M810")
        sqlTxt.AppendLine("Select   ItemCupomFiscal.No_NaturezaReceita,")
        ' The unit price is reduced by Vl_AltFinalCupom before multiplying. For example, 2 units
        ' at 10.00 with 0.50 in that column give 2 × 9.50 = 19.00. The outer Round keeps the
        ' summed total at two decimals.
        sqlTxt.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As Vl_Total")
        sqlTxt.AppendLine("FROM     ItemCupomFiscal")
        sqlTxt.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sqlTxt.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        ' Receipt items are tied to their header by company, printer, receipt number and emission
        ' date together. This is because a receipt number alone is matched only in combination
        ' with the printer and date here.
        sqlTxt.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sqlTxt.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sqlTxt.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sqlTxt.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlTxt.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
        sqlTxt.AppendLine("         And ItemCupomFiscal.No_CstPisCofins = @NoCstSaida")
        ' Rows flagged as excluded are skipped at both item and header level, so an excluded
        ' header hides all its items even if the items themselves are not flagged.
        sqlTxt.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sqlTxt.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sqlTxt.AppendLine("GROUP BY ItemCupomFiscal.No_NaturezaReceita")
        sqlTxt.AppendLine("")
        ' Merges both inserts into one row per revenue nature. Rows with a NULL nature are grouped
        ' together and reported under 0.
        sqlTxt.AppendLine("Select   IsNull(#M810.No_NaturezaReceita,0) As NoNaturezaReceita,")
        sqlTxt.AppendLine("         SUM(#M810.Vl_Total) As VlTotal")
        sqlTxt.AppendLine("FROM     #M810")
        sqlTxt.AppendLine("GROUP BY #M810.No_NaturezaReceita")


        Return sqlTxt.ToString
    End Function

    Friend Shared Function _registroSpedPisCofins1100SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("Select No_AnoCredito as NoAnoCredito,")
        sqlTxt.AppendLine("       No_MesCredito as NoMesCredito,")
        sqlTxt.AppendLine("       Vl_Credito as VlCredito,")
        sqlTxt.AppendLine("       Vl_CreditoExtemporaneo as VlCreditoExtemporaneo,")
        sqlTxt.AppendLine("       Vl_CreditoDisponivelParaUtilizacao as VlCreditoDisponivelParaUtilizacao,")
        sqlTxt.AppendLine("       Vl_CreditoUtilizadoEmPeriodosAnteriores as VlCreditoUtilizadoEmPeriodosAnteriores,")
        sqlTxt.AppendLine("       Vl_CreditoUtilizadoNessePeriodo as VlCreditoUtilizadoNessePeriodo,")
        sqlTxt.AppendLine("       Vl_CreditoPeriodoFuturo as VlCreditoPeriodoFuturo")
        sqlTxt.AppendLine("FROM   CreditoPIS")
        sqlTxt.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlTxt.AppendLine("       And No_AnoApuracao = @NoAno")
        sqlTxt.AppendLine("       And No_MesApuracao = @NoMes")

        Return sqlTxt.ToString
    End Function

    Friend Shared Function _registroSped1300SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("Select   EstoqueSisTubulacao.Cd_Produto As CdProduto,")
        sqlTxt.AppendLine("         EstoqueSisTubulacao.Dt_Estoque As DtLmc,")
        sqlTxt.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0)) As QtTotEstAbertura,")
        sqlTxt.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0)) As QtTotVolumeRec,")
        ' Available volume is opening stock plus receipts. For example, 1000.000 + 500.000 =
        ' 1500.000.
        sqlTxt.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0) + IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0)) As QtVolumeDisp,")
        sqlTxt.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0)) As QtVendaDia,")
        ' Book stock is opening plus receipts minus sales. With 1000.000 + 500.000 − 300.000 this
        ' gives 1200.000, computed per row and then summed.
        sqlTxt.AppendLine("         Sum(Round(Round(IsNull(EstoqueSisTubulacao.Qt_EstoqueAnt,0),3),3) + Round(IsNull(EstoqueSisTubulacao.Qt_Entradas,0),3) - Round(IsNull(EstoqueSisTubulacao.Qt_Saidas,0),3)) As QtEstoqueEscritural,")
        ' A negative closing stock is clipped to 0 per row before summing. For example, rows of
        ' −2.000 and 5.000 total 5.000, not 3.000.
        sqlTxt.AppendLine("         Sum(Case When IsNull(Round(EstoqueSisTubulacao.Qt_Estoque, 3), 0) < 0 Then 0")
        sqlTxt.AppendLine("                  Else IsNull(Round(EstoqueSisTubulacao.Qt_Estoque, 3), 0)")
        sqlTxt.AppendLine("             End) As QtEstoqueFechamento")
        sqlTxt.AppendLine("FROM     EstoqueSisTubulacao")
        sqlTxt.AppendLine("WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("         And EstoqueSisTubulacao.Dt_Estoque Between  @DtInicio And @DtFinal")
        sqlTxt.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_Produto,")
        sqlTxt.AppendLine("         EstoqueSisTubulacao.Dt_Estoque")
        Return sqlTxt.ToString

    End Function

    Friend Shared Function _registroSped1310SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        ' MIN picks a single tank when several EstoqueLMC rows match. When nothing matches,
        ' NoTanque is NULL.
        sqlTxt.AppendLine("Select   (Select MIN(No_Tanque)")
        sqlTxt.AppendLine("          FROM   EstoqueLMC")
        sqlTxt.AppendLine("          WHERE  EstoqueLMC.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                 And EstoqueLMC.Cd_SisTubulacao = EstoqueSisTubulacao.Cd_SisTubulacao")
        sqlTxt.AppendLine("                 And EstoqueLMC.Dt_Lmc = EstoqueSisTubulacao.Dt_Estoque")
        sqlTxt.AppendLine("                 And EstoqueLMC.Cd_Produto = EstoqueSisTubulacao.Cd_Produto) As NoTanque,")
        sqlTxt.AppendLine("         EstoqueSisTubulacao.Cd_SisTubulacao As CdSisTubulacao,")
        sqlTxt.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0) As QtEstoqueAnt,")
        sqlTxt.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0) As QtEntradas,")
        ' Here NULL is replaced before rounding, unlike the neighbouring columns. Both orders give
        ' the same value, since Round of 0 is 0.
        sqlTxt.AppendLine("         Round(IsNull(EstoqueSisTubulacao.Qt_EstoqueAnt,0),3) + Round(IsNull(EstoqueSisTubulacao.Qt_Entradas,0),3) As QtEstoqueDisponivel,")
        sqlTxt.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0) As QtSaidas,")
        sqlTxt.AppendLine("         IsNull(Round(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),3),0) + IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0) - IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0) As QtEstoqueEscritural,")
        ' The sign test uses the unrounded stock, and any negative value is reported as 0.
        ' Otherwise the value is rounded to 3 decimals.
        sqlTxt.AppendLine("         Case When IsNull(EstoqueSisTubulacao.Qt_Estoque,0) < 0 Then 0")
        sqlTxt.AppendLine("              Else IsNull(Round(EstoqueSisTubulacao.Qt_Estoque,3),0)")
        sqlTxt.AppendLine("         End As QtEstoque")
        sqlTxt.AppendLine("FROM     EstoqueSisTubulacao")
        sqlTxt.AppendLine("WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("         And EstoqueSisTubulacao.Cd_Produto = @CdProduto")
        sqlTxt.AppendLine("         And EstoqueSisTubulacao.Dt_Estoque = @DtInventarioEstoque")
        sqlTxt.AppendLine("ORDER BY EstoqueSisTubulacao.Dt_Estoque,")
        sqlTxt.AppendLine("         EstoqueSisTubulacao.Cd_Produto")
        Return sqlTxt.ToString
    End Function

    Friend Shared Function _registroSped1320ASQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("Select   Abastecimento.Cd_Bico As CdBico,")
        sqlTxt.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,0) As CdDescontinuidadeEncerranteBico,")
        sqlTxt.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Ds_Motivo,'') As DsMotivo,")
        sqlTxt.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,'') As NmEmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,'') As CdCnpjEmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,'') As CdCpfTecnicoFezManutencaoBomba,")
        ' A fueling's opening reading is its closing reading minus its litres. For example,
        ' fuelings closing at 1000.000 with 20 L and at 1050.000 with 50 L give an initial of
        ' Min(980.000, 1000.000) = 980.000 and a final of 1050.000.
        sqlTxt.AppendLine("         Round(Min(Abastecimento.No_EncerranteFechamento - Abastecimento.Qt_Litros),3) As NoEncerranteInicial,")
        sqlTxt.AppendLine("         Round(Max(Abastecimento.No_EncerranteFechamento),3) As NoEncerranteFinal,")
        ' Litres of fuelings with a nonzero Ic_Afericao go to QtAfericao and all others to
        ' QtVendas, so each litre is counted in exactly one of the two columns.
        sqlTxt.AppendLine("         Sum(Case When Abastecimento.Ic_Afericao = 0 then 0")
        sqlTxt.AppendLine("                  Else Abastecimento.Qt_Litros")
        sqlTxt.AppendLine("             End) As QtAfericao,")
        sqlTxt.AppendLine("         Sum(Case When Abastecimento.Ic_Afericao = 0 then Abastecimento.Qt_Litros")
        sqlTxt.AppendLine("                  Else 0")
        sqlTxt.AppendLine("             End) As QtVendas")
        sqlTxt.AppendLine("FROM     Abastecimento")
        ' A discontinuity row is attached when its previous sequence equals the fueling's meter
        ' sequence. When none matches, the IsNull defaults give 0 and empty strings.
        sqlTxt.AppendLine("         LEFT JOIN DescontinuidadeEncerranteBico ON DescontinuidadeEncerranteBico.Cd_Bico = Abastecimento.Cd_Bico")
        sqlTxt.AppendLine("                   And DescontinuidadeEncerranteBico.No_SequenciaDeEncerranteAnterior = Abastecimento.No_SequenciaDeEncerrante")
        sqlTxt.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("         And Abastecimento.Dt_Termino Between @DtInicial and @DtFim")
        sqlTxt.AppendLine("         And Abastecimento.Cd_SisTubulacao = @CdSisTubulacao")
        sqlTxt.AppendLine(" And Abastecimento.Tp_OrigemRegistro IN(1, 2)")
        ' Grouping by the meter sequence splits a nozzle into one row per sequence, so a meter
        ' reset in the period gives separate initial and final readings instead of mixing readings
        ' from both sides of the reset.
        sqlTxt.AppendLine("GROUP BY Abastecimento.Cd_Bico,")
        sqlTxt.AppendLine("         DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,")
        sqlTxt.AppendLine("         Abastecimento.No_SequenciaDeEncerrante,")
        sqlTxt.AppendLine("         DescontinuidadeEncerranteBico.Ds_Motivo,")
        sqlTxt.AppendLine("         DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba")
        Return sqlTxt.ToString
    End Function

    ''' <summary>
    ''' Returns the same column names as the query above, but for every nozzle of the pipeline
    ''' system regardless of activity. Volumes are zero and discontinuity data is blank, which suits
    ''' periods without fuelings.
    ''' </summary>
    Friend Shared Function _registroSped1320BSQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("SELECT   Bico.Cd_Bico as CdBico,")
        sqlTxt.AppendLine("         0 As CdDescontinuidadeEncerranteBico,")
        sqlTxt.AppendLine("         '' As DsMotivo,")
        sqlTxt.AppendLine("         '' As NmEmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         '' As CdCnpjEmpresaFezManutencaoBomba,")
        sqlTxt.AppendLine("         '' As CdCpfTecnicoFezManutencaoBomba,")
        ' Takes the closing reading of the latest fueling before @DtInicial for this nozzle, or 0
        ' if none exists. Initial and final use the same subquery, so they are always equal.
        sqlTxt.AppendLine("         IsNull((SELECT   TOP 1")
        sqlTxt.AppendLine("                          Abastecimento.No_EncerranteFechamento")
        sqlTxt.AppendLine("                 FROM Abastecimento")
        sqlTxt.AppendLine("                 WHERE Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                          And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sqlTxt.AppendLine("                          And Abastecimento.Dt_Termino < @DtInicial")
        sqlTxt.AppendLine("                 ORDER BY Abastecimento.Dt_Termino Desc),0) As NoEncerranteInicial,")
        sqlTxt.AppendLine("         IsNull((SELECT   TOP 1")
        sqlTxt.AppendLine("                          Abastecimento.No_EncerranteFechamento")
        sqlTxt.AppendLine("                 FROM Abastecimento")
        sqlTxt.AppendLine("                 WHERE Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                          And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        sqlTxt.AppendLine("                          And Abastecimento.Dt_Termino < @DtInicial")
        sqlTxt.AppendLine("                 ORDER BY Abastecimento.Dt_Termino Desc),0) As NoEncerranteFinal,")
        sqlTxt.AppendLine("         0 As QtAfericao,")
        sqlTxt.AppendLine("         0 As QtVendas")
        sqlTxt.AppendLine("FROM     Bico")
        sqlTxt.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("         And Bico.Cd_SisTubulacao = @CdSisTubulacao")
        Return sqlTxt.ToString
    End Function

    ''' <summary>
    ''' Lists each pump of the company with its serial, model, pump type and manufacturer name.
    ''' DISTINCT collapses identical rows.
    ''' </summary>
    Friend Shared Function _registroSped1350SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("SELECT Distinct")
        sqlTxt.AppendLine("       Bomba.Cd_Bomba as CdBomba, ")
        sqlTxt.AppendLine("       Bomba.Ds_SerieBomba as DsSerieBomba, ")
        sqlTxt.AppendLine("       FabricanteBomba.Nm_FabricanteBomba as NmFabricanteBomba, ")
        sqlTxt.AppendLine("       ModeloBomba.Ds_ModeloBomba as DsModeloBomba, ")
        sqlTxt.AppendLine("       ModeloBomba.No_TipoBomba as NoTipoBomba")
        sqlTxt.AppendLine("FROM   Bomba")
        ' LEFT JOINs keep a pump that has no model or manufacturer row, returning NULL in those
        ' columns instead of dropping the pump.
        sqlTxt.AppendLine("       LEFT JOIN ModeloBomba On ModeloBomba.Cd_ModeloBomba = Bomba.Cd_ModeloBomba")
        sqlTxt.AppendLine("       LEFT JOIN FabricanteBomba On FabricanteBomba.Cd_FabricanteBomba = ModeloBomba.Cd_FabricanteBomba")
        sqlTxt.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        Return sqlTxt.ToString
    End Function

    Friend Shared Function _registroSped1360SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("SELECT Distinct")
        sqlTxt.AppendLine("       LacreBomba.Ds_LacreBomba as DsLacreBomba, ")
        sqlTxt.AppendLine("       LacreBomba.Dt_AplicacaoLacreBomba as DtAplicacaoLacreBomba")
        sqlTxt.AppendLine("FROM   Bomba")
        ' With an INNER JOIN, a pump with no seals returns no rows at all.
        sqlTxt.AppendLine("       INNER JOIN LacreBomba ON LacreBomba.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                  And LacreBomba.Cd_Bomba = Bomba.Cd_Bomba")
        sqlTxt.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("       And Bomba.Cd_Bomba = @CdBomba")
        Return sqlTxt.ToString
    End Function

    ''' <summary>
    ''' Active nozzles of one pump, each with its product and a tank number taken from the nozzle's
    ''' pipeline system.
    ''' </summary>
    Friend Shared Function _registroSped1370SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("SELECT Bico.Cd_Bico as CdBico,")
        sqlTxt.AppendLine("       Bico.Cd_Produto as CdProduto,")
        ' When the pipeline system has several tanks, the lowest tank number is used. NoTanque is
        ' NULL when it has none.
        sqlTxt.AppendLine("       (SELECT MIN(Tanque.No_Tanque)")
        sqlTxt.AppendLine("        FROM   Tanque")
        sqlTxt.AppendLine("        WHERE  Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("               And Cd_SisTubulacao = Bico.Cd_SisTubulacao) As NoTanque")
        sqlTxt.AppendLine("FROM   Bomba")
        sqlTxt.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = Bomba.Cd_PessoaUsuaria")
        sqlTxt.AppendLine("                  And Bico.Cd_Bomba = Bomba.Cd_Bomba")
        sqlTxt.AppendLine("WHERE  Bomba.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sqlTxt.AppendLine("       And Bomba.Cd_Bomba = @CdBomba")
        ' Nozzles with Ic_Ativo equal to 0 are left out. Any nonzero value counts as active.
        sqlTxt.AppendLine("        And Bico.Ic_Ativo <> 0")
        Return sqlTxt.ToString
    End Function


    ''' <summary>
    ''' Same columns and filters as the PIS credit query, but read from CreditoCofins, so both
    ''' results can be consumed by the same column names.
    ''' </summary>
    Friend Shared Function _registroSpedPisCofins1500SQL() As String

        Dim sqlTxt As New System.Text.StringBuilder

        sqlTxt.AppendLine("")
        sqlTxt.AppendLine("SELECT No_AnoCredito as NoAnoCredito,")
        sqlTxt.AppendLine("       No_MesCredito as NoMesCredito,")
        sqlTxt.AppendLine("       Vl_Credito as VlCredito,")
        sqlTxt.AppendLine("       Vl_CreditoExtemporaneo as VlCreditoExtemporaneo,")
        sqlTxt.AppendLine("       Vl_CreditoDisponivelParaUtilizacao as VlCreditoDisponivelParaUtilizacao,")
        sqlTxt.AppendLine("       Vl_CreditoUtilizadoEmPeriodosAnteriores as VlCreditoUtilizadoEmPeriodosAnteriores,")
        sqlTxt.AppendLine("       Vl_CreditoUtilizadoNessePeriodo as VlCreditoUtilizadoNessePeriodo,")
        sqlTxt.AppendLine("       Vl_CreditoPeriodoFuturo as VlCreditoPeriodoFuturo")
        sqlTxt.AppendLine("FROM   CreditoCofins")
        sqlTxt.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlTxt.AppendLine("       And No_AnoApuracao = @NoAno")
        sqlTxt.AppendLine("       And No_MesApuracao = @NoMes")

        Return sqlTxt.ToString
    End Function

End Class
