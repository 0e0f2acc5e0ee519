' Builds parameterized T-SQL batches as strings and runs none of them. The caller binds the
' parameters, executes each batch and reads its result set. The first three batches total ICMS ST
' amounts to be restituted or complemented, either from daily stock movement or from model 65 sale
' items. The last three report fuel stock by product and day, by pipe system, and by nozzle meter
' readings. Parameter names are not uniform across the functions, so each caller must bind exactly
' the names its batch uses.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Friend Class SpedFiscalDALSQL

#Region "ST"
    ''' <summary>
    ''' Registro 1250 SPED até 2020
    ''' </summary>
    Friend Shared Function _registroSped1250Ate2020SQL() As String
        ' The batch has three statements: drop the temp table, fill it with per-movement amounts,
        ' then sum it. They share #Analitica and must run on one connection in one command.
        Dim sql As New StringBuilder

        ' Dropping any leftover #Analitica first stops the SELECT INTO below from failing when the
        ' same session runs the batch again.
        sql.AppendLine("    --Apaga a tabela temporária")
        sql.AppendLine("    if object_id('tempdb..#Analitica') is not null")
        sql.AppendLine("       drop table #Analitica")
        sql.AppendLine("    -- Mesma Query do relatório analitico")
        ' For each stock movement, the ST value (units sold times per-unit ST, rounded to 2) is
        ' compared with the sold value times the previous ST rate. The difference goes to exactly
        ' one of the two columns and the other stays 0. For example, 10 units at 1.50 give 15.00,
        ' and 100.00 sold at 12 percent gives 12.00, so Vl_ARestituir is 3.00 and Vl_APagar is 0.
        ' Equal values give 0 in both.
        sql.AppendLine("    SELECT   Convert(Money,Case When Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
        sql.AppendLine("                                     Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) - Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2)")
        sql.AppendLine("                                Else 0")
        sql.AppendLine("                           End) As Vl_ARestituir,")
        sql.AppendLine("             Convert(Money,Case When Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) Then ")
        sql.AppendLine("                                     Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) - Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2)")
        sql.AppendLine("                                Else 0")
        sql.AppendLine("                           End) As Vl_APagar")
        ' SELECT INTO creates #Analitica holding only the two money columns. The ORDER BY further
        ' down does not change the sums taken from it.
        sql.AppendLine("    INTO     #Analitica")
        sql.AppendLine("    FROM     IcmsStdoEstoque")
        sql.AppendLine("             INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Estoque.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        sql.AppendLine("                        And Estoque.Dt_Movimento = IcmsStdoEstoque.Dt_Movimento")
        sql.AppendLine("                        And Estoque.Cd_TipoKardex = IcmsStdoEstoque.Cd_TipoKardex")
        sql.AppendLine("             INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Produto.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        ' GrupoProduto adds no column, but as an inner join it drops products whose group code has
        ' no matching row.
        sql.AppendLine("             INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        ' The fiscal classification is matched on the month and year of @DtInicial. A range that
        ' crosses months therefore uses the start month's rate for every row. Products with no
        ' classification for that month are excluded.
        sql.AppendLine("             INNER JOIN ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicial)")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicial)")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("    WHERE    IcmsStdoEstoque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time of day, so movements later on the @DtFinal day still
        ' fall inside the range.
        sql.AppendLine("             And CONVERT(Date, IcmsStdoEstoque.Dt_Movimento) Between @DtInicial And @DtFinal")
        sql.AppendLine("             And Produto.No_SitTributaria = '060'")
        sql.AppendLine("    ORDER BY Produto.Nm_Produto,")
        sql.AppendLine("             IcmsStdoEstoque.Dt_Movimento")
        ' SUM over no rows yields NULL, and ISNULL turns it into 0. The batch therefore always
        ' returns one row with both totals.
        sql.AppendLine("    SELECT   ISNULL(ROUND(Sum(Vl_ARestituir),2), 0) As VL_ICMS_ST_REST,")
        sql.AppendLine("             ISNULL(ROUND(Sum(Vl_APagar),2), 0) As VL_ICMS_ST_COMPL")
        sql.AppendLine("    FROM     #Analitica")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Registro 1255 SPED
    ''' </summary>
    Friend Shared Function _registroSped1255SQL() As String
        Dim sql As New StringBuilder

        ' The temp table is dropped both before and after the work, so a rerun or a later batch on
        ' the same session finds no leftover #RegistroC185.
        sql.AppendLine("if object_id('tempdb..#RegistroC185') is not null")
        sql.AppendLine("   drop table #RegistroC185")
        sql.AppendLine("")
        ' For each sale item, the per-unit ST from stock is compared with the unit sale price
        ' times the previous ST rate, all rounded to 6 places. Greater gives MG100, and anything
        ' else, including equality, gives MG300. For example, 0.80 against 5.00 times 12 percent
        ' (0.60) gives MG100 with a restitution of 0.20 and a complement of 0.
        sql.AppendLine("SELECT   Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        sql.AppendLine("                   'MG100'")
        sql.AppendLine("              Else 'MG300'")
        sql.AppendLine("         End As COD_MOT_REST_COMPL,")
        ' The item quantity is kept so the per-unit differences can be multiplied into totals in
        ' the final select.
        sql.AppendLine("         ItemNotaSaida.Qt_Unidade As QUANT_CONV,")
        sql.AppendLine("         Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        sql.AppendLine("                   Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) - Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6)")
        sql.AppendLine("              Else 0")
        sql.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_REST,")
        sql.AppendLine("         Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        sql.AppendLine("                   0")
        sql.AppendLine("              Else Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) - Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6)")
        sql.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_COMPL")
        sql.AppendLine("INTO     #RegistroC185")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN TipoNF on TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        ' IcmsStDoKardex contributes no column, but as an inner join it keeps only items whose
        ' kardex entry has a row there.
        sql.AppendLine("         INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And IcmsStDoKardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        sql.AppendLine("         INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        ' Kardex links each item to its product, date and kardex type, and those keys locate the
        ' per-unit ST in IcmsStDoEstoque.
        sql.AppendLine("         INNER JOIN IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("                    And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
        sql.AppendLine("                    And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
        sql.AppendLine("                    And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        sql.AppendLine("         INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = IcmsStDoEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Estoque.Cd_Produto = IcmsStDoEstoque.Cd_Produto")
        sql.AppendLine("                    And Estoque.Dt_Movimento = IcmsStDoEstoque.Dt_Movimento")
        sql.AppendLine("                    And Estoque.Cd_TipoKardex = IcmsStDoEstoque.Cd_TipoKardex")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        ' Unlike the pre-2020 batches, the rate here comes from the month and year of each item's
        ' own kardex movement, not from @DtInicial.
        sql.AppendLine("                    And ClassificacaoFiscalProduto.No_Mes = Month(Kardex.Dt_Movimento)")
        sql.AppendLine("                    And ClassificacaoFiscalProduto.No_Ano = Year(Kardex.Dt_Movimento)")
        sql.AppendLine("                    And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
        ' Only invoices whose type has model '65' are included, and only items whose own tax
        ' situation is '060'.
        sql.AppendLine("         And TipoNF.Ds_ModeloNF = '65'")
        sql.AppendLine("         And ItemNotaSaida.No_SitTributaria = '060'")
        sql.AppendLine("		 And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        sql.AppendLine("")
        ' Each branch groups by a single code, so it returns one row or none. The result has 0, 1
        ' or 2 rows, and a code with no items is absent. Despite the UNIT column names, the values
        ' are totals: quantity times unit difference, summed and rounded to 2. For example, 3
        ' units at 0.20 give 0.60.
        sql.AppendLine("SELECT   COD_MOT_REST_COMPL,")
        sql.AppendLine("         Round(Sum(QUANT_CONV * Round(VL_UNIT_ICMS_ST_CONV_REST,6)),2) As VL_UNIT_ICMS_ST_CONV_REST,")
        sql.AppendLine("	     0 As VL_UNIT_ICMS_ST_CONV_COMPL")
        sql.AppendLine("FROM     #RegistroC185")
        sql.AppendLine("WHERE    COD_MOT_REST_COMPL = 'MG100'")
        sql.AppendLine("GROUP BY COD_MOT_REST_COMPL")
        sql.AppendLine("")
        sql.AppendLine("UNION ALL")
        sql.AppendLine("")
        sql.AppendLine("SELECT   COD_MOT_REST_COMPL,")
        sql.AppendLine("         0 As VL_UNIT_ICMS_ST_CONV_REST,")
        sql.AppendLine("	     Round(Sum(QUANT_CONV * Round(VL_UNIT_ICMS_ST_CONV_COMPL,6)),2) As VL_UNIT_ICMS_ST_CONV_COMPL")
        sql.AppendLine("FROM     #RegistroC185")
        sql.AppendLine("WHERE    COD_MOT_REST_COMPL = 'MG300'")
        sql.AppendLine("GROUP BY COD_MOT_REST_COMPL")
        sql.AppendLine("")
        ' Dropping the temp table at the end frees it right away instead of leaving it until the
        ' session closes.
        sql.AppendLine("if object_id('tempdb..#RegistroC185') is not null")
        sql.AppendLine("   drop table #RegistroC185")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Registro 1255 SPED até 2020
    ''' </summary>
    Friend Shared Function _registroSped1255Ate2020SQL() As String
        ' The per-movement amounts are built exactly as in the pre-2020 record 1250 batch, but the
        ' totals are returned as two coded rows.
        Dim sql As New StringBuilder

        sql.AppendLine("    --Apaga a tabela temporária")
        sql.AppendLine("    if object_id('tempdb..#Analitica') is not null")
        sql.AppendLine("       drop table #Analitica")
        sql.AppendLine("    -- Mesma Query do relatório analitico")
        sql.AppendLine("    SELECT   Convert(Money,Case When Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) Then ")
        sql.AppendLine("                                     Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) - Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2)")
        sql.AppendLine("                                Else 0")
        sql.AppendLine("                           End) As Vl_ARestituir,")
        sql.AppendLine("             Convert(Money,Case When Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) Then ")
        sql.AppendLine("                                     Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) - Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2)")
        sql.AppendLine("                                Else 0")
        sql.AppendLine("                           End) As Vl_APagar")
        sql.AppendLine("    INTO     #Analitica")
        sql.AppendLine("    FROM     IcmsStdoEstoque")
        sql.AppendLine("             INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Estoque.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        sql.AppendLine("                        And Estoque.Dt_Movimento = IcmsStdoEstoque.Dt_Movimento")
        sql.AppendLine("                        And Estoque.Cd_TipoKardex = IcmsStdoEstoque.Cd_TipoKardex")
        sql.AppendLine("             INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Produto.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        sql.AppendLine("             INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("             INNER JOIN ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicial)")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicial)")
        sql.AppendLine("                        And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("    WHERE    IcmsStdoEstoque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("             And CONVERT(date, IcmsStdoEstoque.Dt_Movimento) Between @DtInicial And @DtFinal")
        sql.AppendLine("             And Produto.No_SitTributaria = '060'")
        sql.AppendLine("    ORDER BY Produto.Nm_Produto,")
        sql.AppendLine("             IcmsStdoEstoque.Dt_Movimento")
        ' Without GROUP BY, each aggregate branch yields one row even when its WHERE matches
        ' nothing, and ISNULL then gives 0. This batch therefore always returns exactly two rows,
        ' MG100 first, where the record 1255 batch leaves out empty codes.
        sql.AppendLine("    SELECT   'MG100' As COD_MOT_REST_COMPL,")
        sql.AppendLine("             ISNULL(ROUND(Sum(Vl_ARestituir),2), 0) As VL_UNIT_ICMS_ST_CONV_REST,")
        sql.AppendLine("             0 As VL_UNIT_ICMS_ST_CONV_COMPL")
        sql.AppendLine("    FROM     #Analitica")
        sql.AppendLine("    WHERE    Vl_ARestituir > 0")
        sql.AppendLine("    UNION ALL")
        ' UNION ALL takes column names from the first select, so this row is still read under
        ' COD_MOT_REST_COMPL.
        sql.AppendLine("    SELECT   'MG300' As COD_MOT_REST_COMP,")
        sql.AppendLine("             0 As VL_UNIT_ICMS_ST_CONV_REST,")
        sql.AppendLine("             ISNULL(ROUND(Sum(Vl_APagar),2), 0) As VL_UNIT_ICMS_ST_CONV_COMPL")
        sql.AppendLine("    FROM     #Analitica")
        sql.AppendLine("    WHERE    Vl_APagar > 0")

        Return sql.ToString
    End Function

#End Region

#Region "COMBUSTÍVEIS"

    ''' <summary>
    ''' Registro 1300 SPED
    ''' </summary>
    Friend Shared Function _registroSped1300SQL() As String
        ' Returns one row per product and stock day, summing over all pipe systems of that
        ' product. Only days that also have a matching Lmc row are kept. This query binds
        ' @DtInicio, not @DtInicial.
        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   EstoqueSisTubulacao.Cd_Produto as CdProduto,")
        sql.AppendLine("         EstoqueSisTubulacao.Dt_Estoque As DtLmc,")
        ' Each quantity is rounded to 3 places and nulls count as 0 before summing. The totals
        ' therefore match sums of the per-pipe-system values that the record 1310 query reports.
        sql.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0)) As QtTotEstAbertura,")
        sql.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0)) As QtTotVolumeRec,")
        sql.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0) + IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0)) As QtVolumeDisp,")
        sql.AppendLine("         Sum(IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0)) As QtVendaDia,")
        ' The book stock is opening plus receipts minus sales. For example, 1000.1234, 500 and
        ' 300.5 become 1000.123 + 500 - 300.5 = 1199.623.
        sql.AppendLine("         Sum(Round(Round(IsNull(EstoqueSisTubulacao.Qt_EstoqueAnt,0),3),3) + Round(IsNull(EstoqueSisTubulacao.Qt_Entradas,0),3) - Round(IsNull(EstoqueSisTubulacao.Qt_Saidas,0),3)) As QtEstoqueEscritural,")
        ' Negative closing stock is clamped to 0 per row before the sum. A single negative pipe
        ' system therefore cannot reduce the product's total.
        sql.AppendLine("         Sum(Case When IsNull(Round(EstoqueSisTubulacao.Qt_Estoque, 3), 0) < 0 Then 0")
        sql.AppendLine("                  Else IsNull(Round(EstoqueSisTubulacao.Qt_Estoque, 3), 0)")
        sql.AppendLine("             End) As QtEstoqueFechamento")
        sql.AppendLine("FROM     EstoqueSisTubulacao")
        sql.AppendLine("         INNER Join Lmc ON Lmc.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Lmc.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
        sql.AppendLine("                    And Lmc.Dt_Lmc = EstoqueSisTubulacao.Dt_Estoque")
        sql.AppendLine("WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And EstoqueSisTubulacao.Dt_Estoque Between  @DtInicio And @DtFinal")
        sql.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_Produto,")
        sql.AppendLine("         EstoqueSisTubulacao.Dt_Estoque")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Registro 1310 SPED
    ''' </summary>
    Friend Shared Function _registroSped1310SQL() As String
        ' Returns one row per pipe system for a single product and date, using the same rounding
        ' and null handling as the record 1300 totals.
        Dim sql As New StringBuilder

        sql.AppendLine("")
        ' Looks up a tank number from EstoqueLMC for the same pipe system, day and product.
        ' NoTanque is NULL when no such row exists.
        sql.AppendLine("SELECT   (SELECT TOP 1 No_Tanque")
        sql.AppendLine("          FROM   EstoqueLMC")
        sql.AppendLine("          WHERE  EstoqueLMC.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
        sql.AppendLine("                 And EstoqueLMC.Cd_SisTubulacao = EstoqueSisTubulacao.Cd_SisTubulacao")
        sql.AppendLine("                 And EstoqueLMC.Dt_Lmc = EstoqueSisTubulacao.Dt_Estoque")
        sql.AppendLine("                 And EstoqueLMC.Cd_Produto = EstoqueSisTubulacao.Cd_Produto) As NoTanque,")
        sql.AppendLine("         EstoqueSisTubulacao.Cd_SisTubulacao as CdSisTubulacao,")
        sql.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),0) As QtEstoqueAnt,")
        sql.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0) As QtEntradas,")
        sql.AppendLine("         Round(IsNull(EstoqueSisTubulacao.Qt_EstoqueAnt,0),3) + Round(IsNull(EstoqueSisTubulacao.Qt_Entradas,0),3) As QtEstoqueDisponivel,")
        sql.AppendLine("         IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0) As QtSaidas,")
        ' Book stock here is opening plus receipts minus sales, each rounded to 3 places with
        ' nulls treated as 0.
        sql.AppendLine("         IsNull(Round(Round(EstoqueSisTubulacao.Qt_EstoqueAnt,3),3),0) + IsNull(Round(EstoqueSisTubulacao.Qt_Entradas,3),0) - IsNull(Round(EstoqueSisTubulacao.Qt_Saidas,3),0) As QtEstoqueEscritural,")
        ' The sign test uses the unrounded value, so a slightly negative closing stock also
        ' becomes 0.
        sql.AppendLine("         Case When IsNull(EstoqueSisTubulacao.Qt_Estoque,0) < 0 Then 0")
        sql.AppendLine("              Else IsNull(Round(EstoqueSisTubulacao.Qt_Estoque,3),0)")
        sql.AppendLine("         End As QtEstoque")
        sql.AppendLine("FROM     EstoqueSisTubulacao")
        sql.AppendLine("WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And EstoqueSisTubulacao.Cd_Produto = @CdProduto")
        sql.AppendLine("         And EstoqueSisTubulacao.Dt_Estoque = @DtEstoque")
        sql.AppendLine("ORDER BY EstoqueSisTubulacao.Dt_Estoque,")
        sql.AppendLine("         EstoqueSisTubulacao.Cd_Produto")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Registro 1320 SPED - Abastecimento
    ''' </summary>
    Friend Shared Function _registroSped1320ASQL() As String
        ' Returns meter and volume figures per nozzle for one pipe system over a date range. It
        ' binds @DtFim as the end date.
        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   Abastecimento.Cd_Bico as CdBico,")
        ' The LEFT JOIN keeps fuelings with no recorded discontinuity. For those, ISNULL supplies
        ' 0 for the code and empty strings for the text columns.
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,0) As CdDescontinuidadeEncerranteBico,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Ds_Motivo,'') As DsMotivo,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,'') As NmEmpresaFezManutencaoBomba,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,'') As CdCnpjEmpresaFezManutencaoBomba,")
        sql.AppendLine("         IsNull(DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba,'') As CdCpfTecnicoFezManutencaoBomba,")
        ' Each closing reading minus its liters is that fueling's opening reading. The minimum of
        ' these is the period's initial reading, and the maximum closing reading is the final one.
        ' For example, a fueling of 10 litres closing at 1000.5 and one of 30 closing at 1030.5
        ' give 990.5 to 1030.5.
        sql.AppendLine("         Round(Min(Abastecimento.No_EncerranteFechamento - Abastecimento.Qt_Litros),3) As NoEncerranteInicial,")
        sql.AppendLine("         Round(Max(Abastecimento.No_EncerranteFechamento),3) As NoEncerranteFinal,")
        ' Liters are split by the calibration flag. A 0 flag counts as sales and any other value
        ' counts as calibration, so each fueling adds to exactly one of the two sums.
        sql.AppendLine("         Sum(Case When Abastecimento.Ic_Afericao = 0 then 0")
        sql.AppendLine("                  Else Abastecimento.Qt_Litros")
        sql.AppendLine("             End) As QtAfericao,")
        sql.AppendLine("         Sum(Case When Abastecimento.Ic_Afericao = 0 then Abastecimento.Qt_Litros")
        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As QtVendas")
        sql.AppendLine("FROM     Abastecimento")
        sql.AppendLine("         LEFT JOIN DescontinuidadeEncerranteBico ON DescontinuidadeEncerranteBico.Cd_Bico = Abastecimento.Cd_Bico")
        sql.AppendLine("                   And DescontinuidadeEncerranteBico.No_SequenciaDeEncerranteAnterior = Abastecimento.No_SequenciaDeEncerrante")
        sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And Abastecimento.Dt_Termino Between @DtInicial and @DtFim")
        sql.AppendLine("         And Abastecimento.Cd_SisTubulacao = @CdSisTubulacao")
        ' Only fuelings with origin type 1 or 2 are included.
        sql.AppendLine(" And Abastecimento.Tp_OrigemRegistro IN(1, 2)")
        ' Grouping also by the meter sequence yields a separate row, with its own initial and
        ' final readings, for each sequence a nozzle went through in the period.
        sql.AppendLine("GROUP BY Abastecimento.Cd_Bico,")
        sql.AppendLine("         DescontinuidadeEncerranteBico.Cd_DescontinuidadeEncerranteBico,")
        sql.AppendLine("         Abastecimento.No_SequenciaDeEncerrante,")
        sql.AppendLine("         DescontinuidadeEncerranteBico.Ds_Motivo,")
        sql.AppendLine("         DescontinuidadeEncerranteBico.Nm_EmpresaFezManutencaoBomba,")
        sql.AppendLine("         DescontinuidadeEncerranteBico.Cd_CnpjEmpresaFezManutencaoBomba,")
        sql.AppendLine("         DescontinuidadeEncerranteBico.Cd_CpfTecnicoFezManutencaoBomba")

        Return sql.ToString

    End Function

#End Region

End Class
