' Builds, but does not run, one T-SQL batch for the closing summary of one Caixa. The batch fills
' the scratch table TempRelCaixa14 and then reads it back. It first empties the table, then
' appends summary rows (groups 00.xx), debit details (01.xx), credit details (02.xx) and
' per-document receipt breakdowns (03.xx); each row carries four captions, a group code and name,
' an item code and name and up to three values. Totals computed by the caller are written into the
' SQL text as literals, while the Caixa and user are read through @CdCaixa and @CdPessoaUsuaria,
' which the executing code must bind. Boolean switches, some combined with settings from
' Contexto.EmpresaUsuariaBO, decide whether certain detail sections are appended.
#Region "Imports"

Imports BriviLio.Valor.Comum.Substituir
Imports System.Data.SqlClient
Imports System.Text
Imports System.Drawing.Printing

Imports BriviLio.Valor.TimerES


#End Region

Partial Friend Class CaixaDALSQL

#Region "Parte 12 de 22"

#Region "_gerarDadosParaResumoDeCaixaTipo2SQL"
    Friend Shared Function _gerarDadosParaResumoDeCaixaTipo2SQL(ByVal CdPessoaUsuaria As Int32,
                                                                ByVal CdCaixa As Int32,
                                                                ByVal VlSobraSangria As Decimal,
                                                                ByVal VlFaltaSangria As Decimal,
                                                                ByVal VlOutrosCreditos As Decimal,
                                                                ByVal VlOutrosDebitos As Decimal,
                                                                ByVal VlTotCreditos As Decimal,
                                                                ByVal VlTotDebitos As Decimal,
                                                                ByVal IcSeraImpressoEmECF As Boolean,
                                                                ByVal IcDetalharSuprimentos As Boolean) As String

        ' Every fragment goes in through AppendLine, so each ends in a newline and consecutive
        ' statements stay separated even where no blank line is added between them, as after the
        ' fuel-detail GROUP BY further down.
        Dim s As New StringBuilder

        ' Runs first so that the closing SELECT sees only rows inserted by this batch; there is no
        ' WHERE clause, so every row in the table is removed, whatever Caixa produced it.
        s.AppendLine("DELETE FROM TempRelCaixa14")

        ' INSERT ... SELECT without a column list places values by position, so each SELECT must
        ' yield exactly eleven expressions in the table's column order; the As aliases are labels
        ' only and do not steer where a value lands.
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'VALOR' As Label4,")
        ' Cd_Grupo is text: 00.xx summary, 01.xx debit details, 02.xx credit details, 03.xx
        ' receipt breakdowns, so a text sort keeps that sequence and 00.10 comes before 00.20.
        s.AppendLine("       '00.00' As Cd_Grupo,")
        s.AppendLine("       'RESULTADO' As Nm_Grupo,")
        s.AppendLine("       0 As Cd_Item,")
        s.AppendLine("       'DÉBITOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' The debit total is negated so the summary shows it as an outflow. Format gives two
        ' decimals with the current culture's separator, so 150.5 becomes -150,50 where the comma
        ' is the decimal mark. The text then passes through SubstituirVirgulaPorPonto before being
        ' spliced in; the literal must carry a dot, because SQL would read a comma as the start of
        ' another column.
        s.AppendLine("       " & SubstituirVirgulaPorPonto(Format(VlTotDebitos * -1, "#########0.00")) & " As Valor3")
        ' Blank lines only make the generated batch easier to read; T-SQL needs no separator
        ' between the statements.
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'VALOR' As Label4,")
        s.AppendLine("       '00.00' As Cd_Grupo,")
        s.AppendLine("       'RESULTADO' As Nm_Grupo,")
        s.AppendLine("       0 As Cd_Item,")
        s.AppendLine("       'CRÉDITOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' Credits are VlTotCreditos plus the surplus minus the shortfall; for example, 1000 + 5 -
        ' 2 gives the literal 1003.00.
        s.AppendLine("       " & SubstituirVirgulaPorPonto(Format(VlTotCreditos + VlSobraSangria - VlFaltaSangria, "#########0.00")) & " As Valor3")
        s.AppendLine("")

        'Debitos

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Group 00.10 holds one total per debit line. Each of these queries aggregates without
        ' GROUP BY, so it inserts exactly one row even when nothing matches.
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       1 As Cd_Item,")
        s.AppendLine("       'D01-VENDAS DE COMBUSTIVEIS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' Each item is rounded to cents before summing, so 2.5 × 5.899 = 14.7475 counts as 14.75.
        ' IsNull turns the NULL that Sum returns over no rows into 0.
        s.AppendLine("       IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),0) As Valor3")
        s.AppendLine("FROM   ItemNotaSaida")
        s.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        s.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        ' Produto is LEFT JOINed, but the WHERE test on Produto.Fl_VendBomba is not true for NULL,
        ' so items with no matching product drop out of this total.
        s.AppendLine("       LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        s.AppendLine("WHERE  NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("       And No_Tipo = 1")
        ' Fl_VendBomba splits the sales: nonzero counts here as fuel and zero counts in the next
        ' total as products, so an item with a product falls into exactly one of the two.
        s.AppendLine("       And Produto.Fl_VendBomba <> 0 -- Calculo Combustíveis")
        s.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        ' Only notes that are not cancelled and have No_StatusNFe 0, 1 or 4 count. The same pair
        ' of filters recurs in every NotaSaida-based section, so the totals and the details draw
        ' on the same notes.
        s.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       2 As Cd_Item,")
        s.AppendLine("       'D02-VENDAS DE PRODUTOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        s.AppendLine("       IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),0) As Valor3")
        s.AppendLine("FROM   ItemNotaSaida")
        s.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        s.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        s.AppendLine("       LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        s.AppendLine("WHERE  NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("       And No_Tipo = 1")
        s.AppendLine("       And Produto.Fl_VendBomba = 0 -- Calculo Produtos")
        s.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        s.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       3 As Cd_Item,")
        s.AppendLine("       'D03-VENDAS DE SERVIÇOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor3,")
        ' Services are chosen by No_Tipo = 2 alone, with no Fl_VendBomba test. The sum lands in
        ' the last column by position, whatever its alias.
        s.AppendLine("       IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),0) As Valor2")
        s.AppendLine("FROM   ItemNotaSaida")
        s.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        s.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        s.AppendLine("       LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        s.AppendLine("WHERE  NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("       And No_Tipo = 2 -- Calculo Serviços")
        s.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        s.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       4 As Cd_Item,")
        s.AppendLine("       'D04-CONTAS RECEBIDAS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' D04 adds every Recebimento of the Caixa with Tp_DocDebito 10, the same filter used by
        ' the 01.04 account detail.
        s.AppendLine("       IsNull(Sum(Vl_Recebimento),0) As Valor3")
        s.AppendLine("FROM   Recebimento")
        s.AppendLine("WHERE  Cd_Caixa = @CdCaixa")
        s.AppendLine("       AND (Tp_DocDebito = 10)")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       5 As Cd_Item,")
        s.AppendLine("       'D05-SUPRIMENTOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' D05 sums this user's receipts for the Caixa that are flagged Ic_Suprimento (any nonzero
        ' value). Like the other totals it fills the last column by position.
        s.AppendLine("       Isnull(Sum(Vl_Recebimento),0) As Valor2")
        s.AppendLine("FROM   Recebimento")
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("       And Cd_Caixa = @CdCaixa")
        s.AppendLine("       And Ic_Suprimento <> 0")
        s.AppendLine("")

        'S Suprimento

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       5 As Cd_Item,")
        s.AppendLine("       'D06-DESCONTO CF' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' The discount stored on the Caixa row is negated, so a Vl_DescontoCF of 12.30 shows as
        ' -12.30. There is no aggregate here, so one row is inserted per matching Caixa row and
        ' none if that row is absent.
        s.AppendLine("       (Vl_DescontoCF * -1) As Valor2")
        s.AppendLine("FROM   Caixa")
        s.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("       And Cd_Caixa = @CdCaixa")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'DÉBITOS' As Label4,")
        s.AppendLine("       '00.10' As Cd_Grupo,")
        s.AppendLine("       'DÉBITOS' As Nm_Grupo,")
        s.AppendLine("       6 As Cd_Item,")
        s.AppendLine("       'D90-OUTROS DÉBITOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' VlOutrosDebitos is spliced in with its sign unchanged, formatted and converted like the
        ' RESULTADO literals.
        s.AppendLine("       " & SubstituirVirgulaPorPonto(Format(VlOutrosDebitos, "#########0.00")) & " As Valor3")
        s.AppendLine("")

        'Creditos

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'CRÉDITOS' As Label4,")
        ' Group 00.20 holds the credit totals and mirrors the debit block in layout.
        s.AppendLine("       '00.20' As Cd_Grupo,")
        s.AppendLine("       'CRÉDITOS' As Nm_Grupo,")
        s.AppendLine("       7 As Cd_Item,")
        s.AppendLine("       'C01-RECEBIMENTOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Vl_Valor2,")
        ' This total has no IsNull: with no receipts for the Caixa, Sum yields NULL, and NULL plus
        ' the adjustment stays NULL. Both amounts go through Math.Round on Decimal, which rounds
        ' half to even (3.456 becomes 3.46; 0.125 becomes 0.12), and are joined with " - " before
        ' the helper call. The SQL thus reads Sum(Vl_Recebimento) + 3.46 - 1.2 for sobra 3.456 and
        ' falta 1.2. Every receipt of the Caixa counts, with no user filter.
        s.AppendLine("       Sum(Vl_Recebimento) + " & SubstituirVirgulaPorPonto(Math.Round(VlSobraSangria, 2) & " - " & Math.Round(VlFaltaSangria, 2)) & " As Valor3")
        s.AppendLine("FROM   Recebimento")
        s.AppendLine("WHERE  Cd_Caixa = @CdCaixa")
        s.AppendLine("")

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'CRÉDITOS' As Label4,")
        s.AppendLine("       '00.20' As Cd_Grupo,")
        s.AppendLine("       'CRÉDITOS' As Nm_Grupo,")
        s.AppendLine("       8 As Cd_Item,")
        s.AppendLine("       'C02-VENDAS A CRÉDITO' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' Uses Vl_TotalLiquido, so discounts and additions on each note are already reflected;
        ' IsNull gives 0 when no note qualifies.
        s.AppendLine("       IsNull(Sum(NotaSaida.Vl_TotalLiquido),0) As Valor3")
        s.AppendLine("FROM   NotaSaida")
        ' BETWEEN is inclusive, so Cd_TipoVenda 10 and 20 both count as credit sales; the 02.02
        ' detail uses the same range and note filters.
        s.AppendLine("WHERE  NotaSaida.Cd_TipoVenda BETWEEN 10 And 20")
        s.AppendLine("       And Cd_Caixa = @CdCaixa")
        s.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        s.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("")

        'C02
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'CRÉDITOS' As Label4,")
        s.AppendLine("       '00.20' As Cd_Grupo,")
        s.AppendLine("       'CRÉDITOS' As Nm_Grupo,")
        s.AppendLine("       9 As Cd_Item,")
        s.AppendLine("       'C03-VALES' As Nm_Grupo,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' The INNER JOIN keeps only vales whose Cd_Cliente matches a Pessoa. With no such vale,
        ' Sum returns NULL rather than 0. The 02.03 detail applies the same join and filters.
        s.AppendLine("       Sum(Vale.Vl_Vale) As Valor3")
        s.AppendLine("FROM   Vale")
        s.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        s.AppendLine("WHERE  Vale.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("       And Vale.Cd_Caixa = @CdCaixa")
        s.AppendLine("")
        'C03

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
        s.AppendLine("       ' - ' As Label2,")
        s.AppendLine("       ' - ' As Label3,")
        s.AppendLine("       'CRÉDITOS' As Label4,")
        s.AppendLine("       '00.20' As Cd_Grupo,")
        s.AppendLine("       'CRÉDITOS' As Nm_Grupo,")
        s.AppendLine("       9 As Cd_Item,")
        s.AppendLine("       'C90-OUTROS CRÉDITOS' As Nm_Item,")
        s.AppendLine("       Null As Valor1,")
        s.AppendLine("       Null As Valor2,")
        ' VlOutrosCreditos is spliced in as given, formatted and converted like the other
        ' literals.
        s.AppendLine("       " & SubstituirVirgulaPorPonto(Format(VlOutrosCreditos, "#########0.00")) & " As Valor3")
        s.AppendLine("")
        'C90

        'Bicos

        If Not IcSeraImpressoEmECF Or Not Contexto.EmpresaUsuariaBO.IcExigidoPAFECF Then

            ' The encerrante block is added unless the report goes to an ECF and the company
            ' requires PAF-ECF. VB's Or does not short-circuit, so Contexto.EmpresaUsuariaBO is
            ' read on every call, whatever IcSeraImpressoEmECF is. One row is produced per
            ' RespBico record of the Caixa, with the final and initial electronic readings and the
            ' litres sold.
            s.AppendLine("INSERT INTO TempRelCaixa14 ")
            s.AppendLine("SELECT   'BICO - COMBUSTÍVEL - INICIO TURNO' As Label1,")
            s.AppendLine("         'ENCER. FINAL' As Label2,")
            s.AppendLine("         'ENCER. INICIAL' As Label3,")
            s.AppendLine("         'VENDA LITROS' As Label4,")
            s.AppendLine("         '00.31' As Cd_Grupo,")
            s.AppendLine("         'ENCERRANTES' As Nm_Grupo,")
            s.AppendLine("         RespBico.Cd_Bico As Cd_Item,")
            ' Convert(Char, x) without a length pads to 30 characters, hence the Rtrim calls.
            ' Style 108 renders the time as hh:mi:ss, so a label reads like 4 - product name -
            ' 06:00:00, cut to 80 characters by the outer Substring.
            s.AppendLine("         Substring(Rtrim(Convert(Char,RespBico.Cd_Bico)) + ' - ' + Rtrim(Produto.Nm_Produto) + ' - ' + Rtrim(Convert(Char, RespBico.Dt_RespBico, 108)),1,80)  As Nm_Item,")
            s.AppendLine("         RespBico.No_EncerranteEletronicoFechamento As Valor1,")
            s.AppendLine("         RespBico.No_EncerranteEletronicoAbertura As Valor2,")
            s.AppendLine("         RespBico.Qt_Venda As Valor3")
            s.AppendLine("FROM     RespBico")
            s.AppendLine("         INNER JOIN Bico On RespBico.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
            s.AppendLine("                    And RespBico.Cd_Bico = Bico.Cd_Bico")
            s.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
            s.AppendLine("                    And Produto.Cd_Produto = Bico.Cd_Produto")
            s.AppendLine("WHERE    RespBico.Cd_Caixa = @CdCaixa")
            ' This ORDER BY only orders rows as they are selected for insertion; the closing
            ' SELECT has none, so the reading order does not follow it.
            s.AppendLine("ORDER BY RespBico.Cd_Bico,")
            s.AppendLine("         RespBico.Dt_RespBico")
            s.AppendLine("")

        End If

        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Group 00.32 lists each calibration dispensing separately, with litres, price and total,
        ' and is appended regardless of the ECF switches.
        s.AppendLine("SELECT   'BICO - COMBUSTÍVEL - ABASTECIMENTO' As Label1,")
        s.AppendLine("         'LITROS' As Label2,")
        s.AppendLine("         'PREÇO' As Label3,")
        s.AppendLine("         'TOTAL' As Label4,")
        s.AppendLine("         '00.32' As Cd_Grupo,")
        s.AppendLine("         'AFERICOES' As Nm_Grupo,")
        s.AppendLine("         B.Cd_Bico As Cd_Item,")
        ' Here the Abastecimento code is converted without Rtrim, so its padding fills the tail of
        ' the label up to the 80-character cut.
        s.AppendLine("         Substring(Rtrim(Convert(Char,B.Cd_Bico)) + ' - ' + Rtrim(C.Nm_Produto) + ' - ' + Convert(Char,A.Cd_Abastecimento) ,1,80) As Nm_Item,")
        s.AppendLine("         A.Qt_Litros As Valor1,")
        s.AppendLine("         A.Vl_Preco As Valor2,")
        s.AppendLine("         A.Vl_Total As Valor3")
        s.AppendLine("FROM     Abastecimento A")
        s.AppendLine("         INNER JOIN Bico B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        s.AppendLine("                    And B.Cd_Bico = A.Cd_Bico")
        s.AppendLine("         INNER JOIN Produto C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        s.AppendLine("                    And C.Cd_Produto = B.Cd_Produto")
        s.AppendLine("WHERE    A.Cd_Caixa = @CdCaixa")
        ' Any nonzero Ic_Afericao marks a dispensing as calibration.
        s.AppendLine("         And A.Ic_Afericao <> 0")
        s.AppendLine("")

        'Abastecimento (Cd_Caixa) Ic_Afericao 
        'Cd_Abastecimento Qt_Litros Vl_Preco Vl_Total

        'Combustivel 
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Fuel sales per nozzle come only from note items linked to an Abastecimento through
        ' Cd_Abastecimento, because every join here is INNER.
        s.AppendLine("SELECT   'BICO - COMBUSTÍVEL' As Label1,")
        s.AppendLine("         'VENDA LITROS' As Label2,")
        s.AppendLine("         'PREÇO' As Label3,")
        s.AppendLine("         'TOTAL' As Label4,")
        s.AppendLine("         '01.01' As Cd_Grupo,")
        s.AppendLine("         'D01-VENDAS DE COMBUSTÍVEIS' As Nm_Grupo,")
        s.AppendLine("          Abastecimento.Cd_Bico As Cd_Item,")
        ' The nozzle number is padded and cut to two characters, so nozzle 7 becomes '7 ' and
        ' nozzle 12 stays '12'; a three-digit number would lose its last digit.
        s.AppendLine("          Substring(Substring(Convert(Char,Abastecimento.Cd_Bico) + Space(2),1,2) + ' - ' + RTrim(Produto.Nm_Produto),1,80) As Nm_Item,")
        s.AppendLine("          SUM(ItemNotaSaida.Qt_Unidade) As Valor1,")
        s.AppendLine("          ItemNotaSaida.Vl_UnitVenda As Valor2,")
        ' Each line is rounded to cents before summing, as in the D01 total. Valor2 is the unit
        ' price that is part of the grouping.
        s.AppendLine("          SUM(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As Valor3")
        s.AppendLine("FROM      ItemNotaSaida")
        s.AppendLine("          INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                               And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        s.AppendLine("                               And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        s.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                              And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        s.AppendLine("         INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                                  And Abastecimento.Cd_Abastecimento  = ItemNotaSaida.Cd_Abastecimento")
        s.AppendLine("         INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        s.AppendLine("                         AND Bico.Cd_Bico = Abastecimento.Cd_Bico")
        s.AppendLine("WHERE    NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And NotaSaida.Ic_Cancelada  = 0")
        s.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
        ' Grouping by nozzle, product and unit price gives one row per price: a nozzle that sold
        ' at 5.89 and then at 5.99 during the Caixa shows two rows.
        s.AppendLine("GROUP BY Abastecimento.Cd_Bico,")
        s.AppendLine("         Produto.Nm_Produto, ")
        s.AppendLine("         ItemNotaSaida.Vl_UnitVenda ")

        'Produtos
        If Not IcSeraImpressoEmECF Or Not Contexto.EmpresaUsuariaBO.IcExigidoPAFECF Then

            ' Product detail (01.02) follows the same ECF rule as the encerrante block. Rows are
            ' grouped by product group, product and unit price, so one product sold at two prices
            ' gives two rows.
            s.AppendLine("INSERT INTO TempRelCaixa14 ")
            s.AppendLine("SELECT   'GRUPO - PRODUTO - CODIGO' As Label1,")
            s.AppendLine("         'QUANT.' As Label2,")
            s.AppendLine("         'PREÇO' As Label3,")
            s.AppendLine("         'TOTAL' As Label4,")
            s.AppendLine("         '01.02' As Cd_Grupo,")
            s.AppendLine("         'D02-VENDAS DE PRODUTOS' As Nm_Grupo,")
            s.AppendLine("         '1' As Cd_Item,")
            s.AppendLine("         Substring(RTrim(GrupoProduto.Nm_GrupoProduto) + ' - ' + RTrim(Produto.Nm_Produto) + ' - ' + Rtrim(Convert(Char,Produto.Cd_Produto)),1,80) As Nm_Item,")
            s.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As Valor1,")
            s.AppendLine("         ItemNotaSaida.Vl_UnitVenda As Valor2,")
            ' Quantity times price is summed here without rounding each item to cents first.
            s.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Valor3")
            s.AppendLine("FROM     ItemNotaSaida")
            s.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            s.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            s.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            s.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            s.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            ' The INNER JOIN on GrupoProduto leaves out products that have no matching group.
            s.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
            s.AppendLine("WHERE    NotaSaida.Cd_Caixa = @CdCaixa")
            s.AppendLine("         And Produto.Fl_VendBomba = 0")
            ' Products are selected by Produto.No_Tipo = 1 together with Fl_VendBomba = 0.
            s.AppendLine("         And Produto.No_Tipo = 1")
            s.AppendLine("         And NotaSaida.Ic_Cancelada = 0")
            s.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
            s.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
            s.AppendLine("         Produto.Nm_Produto,")
            s.AppendLine("         Produto.Cd_Produto,")
            s.AppendLine("         ItemNotaSaida.Vl_UnitVenda")
            s.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
            s.AppendLine("         Produto.Nm_Produto")
            s.AppendLine("")

        End If

        'Servicos
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Service detail (01.03) has the same shape as the product detail but selects
        ' Produto.No_Tipo = 2, and it is always added.
        s.AppendLine("SELECT   'GRUPO - SERVIÇO - CODIGO' As Label1,")
        s.AppendLine("         'QUANT.' As Label2,")
        s.AppendLine("         'PREÇO' As Label3,")
        s.AppendLine("         'TOTAL' As Label4,")
        s.AppendLine("         '01.03' As Cd_Grupo,")
        s.AppendLine("         'D03-VENDAS DE SERVIÇOS' As Nm_Grupo,")
        s.AppendLine("         '1' As Cd_Item,")
        s.AppendLine("         Substring(RTrim(GrupoProduto.Nm_GrupoProduto) + ' - ' + RTrim(Produto.Nm_Produto) + ' - ' + Rtrim(Convert(Char,Produto.Cd_Produto)),1,80) As Nm_Item,")
        s.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As Valor1,")
        s.AppendLine("         ItemNotaSaida.Vl_UnitVenda As Valor2,")
        s.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda) As Valor3")
        s.AppendLine("FROM     ItemNotaSaida")
        s.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        s.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        s.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        s.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        s.AppendLine("         INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        s.AppendLine("WHERE    NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And Produto.Fl_VendBomba = 0")
        s.AppendLine("         And Produto.No_Tipo = 2")
        s.AppendLine("         And NotaSaida.Ic_Cancelada = 0")
        s.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        s.AppendLine("         Produto.Nm_Produto,")
        s.AppendLine("         Produto.Cd_Produto,")
        s.AppendLine("         ItemNotaSaida.Vl_UnitVenda")
        s.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        s.AppendLine("         Produto.Nm_Produto")
        s.AppendLine("")

        'Contas Recebidas
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Received accounts (01.04) give one row per ContaAReceber. For example, two receipts on
        ' one account, each with Vl_JurosRec 2, Vl_Amortizacao 48 and Vl_Recebimento 50, yield 4,
        ' 96 and 100.
        s.AppendLine("SELECT   'SACADO - CODIGO  - CONTA' As Label1,")
        s.AppendLine("         'JUROS' As Label2,")
        s.AppendLine("         'PRINCIPAL' As Label3,")
        s.AppendLine("         'VALOR PAGO' As Label4,")
        s.AppendLine("         '01.04' As Cd_Grupo,")
        s.AppendLine("         'D04-CONTAS RECEBIDAS' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        ' The label joins the payer's name, the person code and the account number, cut at 80
        ' characters.
        s.AppendLine("         Substring(RTrim(Pessoa.Nm_Pessoa) + ' - ' + Rtrim(Convert(Char,ContaAReceber.Cd_Pessoa)) + ' - Conta:' + Rtrim(Convert(Char,Recebimento.Cd_ContaAReceber)),1,80) As Nm_Item,")
        s.AppendLine("         Sum(Recebimento.Vl_JurosRec) As Valor1,")
        s.AppendLine("         Sum(Recebimento.Vl_Amortizacao) As Valor2,")
        s.AppendLine("         Sum(Recebimento.Vl_Recebimento) As Valor3")
        s.AppendLine("FROM     Recebimento")
        ' A receipt is listed only if it matches a TipoRecebimento, a ContaAReceber and a Pessoa,
        ' because all three joins are INNER.
        s.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN ContaAReceber On Recebimento.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        s.AppendLine("                    And Recebimento.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        s.AppendLine("         INNER JOIN Pessoa On ContaAReceber.Cd_Pessoa = Pessoa.Cd_Pessoa")
        s.AppendLine("WHERE    Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And Recebimento.Tp_DocDebito=10")
        ' The grouping includes the person name and code, which belong to the account, so each
        ' account still yields a single row.
        s.AppendLine("GROUP BY Recebimento.Cd_ContaAReceber,")
        s.AppendLine("         Pessoa.Nm_Pessoa,")
        s.AppendLine("         ContaAReceber.Cd_Pessoa")
        s.AppendLine("ORDER BY Recebimento.Cd_ContaAReceber,")
        s.AppendLine("         Pessoa.Nm_Pessoa")
        s.AppendLine("")

        'Suprimentos
        If IcDetalharSuprimentos Then
            ' Supply detail is added only when IcDetalharSuprimentos is set. It lists each receipt
            ' with Ic_Suprimento = 1 on its own row, with the amount in the last column by
            ' position.
            s.AppendLine("INSERT INTO TempRelCaixa14 ")
            s.AppendLine("SELECT 'DESCRIÇÃO' As Label1,")
            s.AppendLine("       ' - ' As Label2,")
            s.AppendLine("       ' - ' As Label3,")
            s.AppendLine("       'SUPRIMENTO' As Label4,")
            s.AppendLine("       '01.05' As Cd_Grupo,")
            s.AppendLine("       'D05-SUPRIMENTOS' As Nm_Grupo,")
            s.AppendLine("       1 As Cd_Item,")
            ' For types flagged Fl_eChequeTroco, the label adds the document id, bank and agency
            ' after the first 20 characters of the type name. Cast to Varchar without a length
            ' allows up to 30 characters. Under SQL Server's default CONCAT_NULL_YIELDS_NULL, a
            ' NULL in any part makes the whole label NULL. Other types show only the trimmed type
            ' name.
            s.AppendLine("       Case When B.Fl_eChequeTroco = 1 then Substring(RTrim(B.Nm_TipoRecebimento),1,20) + ':' + A.Nm_IdDocumentoRec + ' - BCO:' + Cast(A.Cd_BancoRec As Varchar) + ' - C/C:' +  Cast(A.Cd_AgenciaRec As Varchar)")
            s.AppendLine("            Else RTrim(B.Nm_TipoRecebimento)")
            s.AppendLine("       End As Nm_Item,")
            s.AppendLine("       Null As Valor1,")
            s.AppendLine("       Null As Valor2,")
            s.AppendLine("       A.Vl_Recebimento As Valor2")
            s.AppendLine("FROM   Recebimento A")
            s.AppendLine("       INNER JOIN TipoRecebimento B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            s.AppendLine("                                   And B.Cd_TipoRecebimento = A.Cd_TipoRecebimento")
            s.AppendLine("       LEFT JOIN ChequeTroco C On C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            s.AppendLine("                  And C.No_RecebimentoSuprimento = A.No_Recebimento")
            s.AppendLine("WHERE A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("       And A.Cd_Caixa = @CdCaixa")
            s.AppendLine("       And A.Ic_Suprimento = 1")
            s.AppendLine("")
        End If

        'Outros Debitos
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Other debits (01.90) list each DivergenciaCaixa of the Caixa whose type has
        ' No_NaturezaDivergencia 2; the credit counterpart uses 1. Valor1 and Valor2 are fixed at
        ' zero.
        s.AppendLine("SELECT   'DESCRIÇÃO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '01.90' As Cd_Grupo,")
        s.AppendLine("         'D90-OUTROS DÉBITOS' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Substring(RTrim(Ds_DivergenciaCaixa) + ' - ' + RTrim(Ds_Divergencia),1,80) As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Vl_Divergencia As Valor3")
        s.AppendLine("FROM     DivergenciaCaixa")
        s.AppendLine("         INNER JOIN TipoDivergenciaCaixa On TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa = DivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        s.AppendLine("WHERE    Cd_Caixa = @CdCaixa")
        s.AppendLine("         And No_NaturezaDivergencia = 2")
        s.AppendLine("")

        'Recebimentos
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Receipts by payment form (02.01) give one row per TipoRecebimento, with the count of
        ' receipts in Valor2 and the amount in the last column. Grouping by Cd_TipoRecebimento as
        ' well as the name keeps types with equal names apart and lets the Case below test the
        ' code.
        s.AppendLine("SELECT   'FORMA' As Label1,")
        s.AppendLine("         ' - ' As Label2,")
        s.AppendLine("         'QUANT.' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '02.01' As Cd_Grupo,")
        s.AppendLine("         'C01-RECEBIMENTOS' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Substring(RTrim(TipoRecebimento.Nm_TipoRecebimento),1,80) As Nm_Item,")
        s.AppendLine("         Null As Valor1,")
        s.AppendLine("         COUNT(Recebimento.No_Recebimento) As Valor2,")
        ' Only receipt type 5 gets the sobra/falta adjustment, using the same rounded values as
        ' the C01 total. With type 5 receipts of 800, sobra 5 and falta 2, that row shows 803,
        ' while other types show their plain sums.
        s.AppendLine("         Case When Recebimento.Cd_TipoRecebimento = 5 Then SUM(Recebimento.Vl_Recebimento) + " & SubstituirVirgulaPorPonto(Math.Round(VlSobraSangria, 2) & " - " & Math.Round(VlFaltaSangria, 2)))
        s.AppendLine("              Else Sum (Recebimento.Vl_Recebimento)")
        s.AppendLine("         End As Valor1")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("WHERE    Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        s.AppendLine("         Recebimento.Cd_TipoRecebimento")
        s.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")
        s.AppendLine("")

        'Vendas Credito
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Credit-sale detail (02.02) gives one row per note with Cd_TipoVenda 10 to 20: gross
        ' total, Vl_Acrescimo and net total.
        s.AppendLine("SELECT   'CLIENTE - NFCE' As Label1,")
        s.AppendLine("         'VAL.BRUTO' As Label2,")
        s.AppendLine("         'DESC/ACRE' As Label3,")
        s.AppendLine("         'VAL.LÍQUIDO' As Label4,")
        s.AppendLine("         '02.02' As Cd_Grupo,")
        s.AppendLine("         'C02-VENDAS A CRÉDITO' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        ' Pessoa is LEFT JOINed, but under the default NULL concatenation a missing name makes
        ' Nm_Item NULL; the note's values are still listed.
        s.AppendLine("         Substring(Pessoa.Nm_Pessoa + ' - ' + Rtrim(Convert(Char,NotaSaida.No_Nota)),1,80) As Nm_Item,")
        s.AppendLine("         NotaSaida.Vl_Total As Valor1,")
        s.AppendLine("         NotaSaida.Vl_Acrescimo As Valor2,")
        s.AppendLine("         NotaSaida.Vl_TotalLiquido As Valor3")
        s.AppendLine("FROM     NotaSaida")
        s.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        s.AppendLine("WHERE    NotaSaida.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And Cd_TipoVenda BETWEEN 10 And 20")
        s.AppendLine("         And NotaSaida.Ic_Cancelada = 0")
        s.AppendLine("         And NotaSaida.No_StatusNFe In (0,1,4)")
        s.AppendLine("ORDER BY Pessoa.Nm_Pessoa,")
        s.AppendLine("         NotaSaida.No_Nota")
        s.AppendLine("")

        'Vales
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Vale detail (02.03) gives one row per vale, with no grouping.
        s.AppendLine("SELECT   'CLIENTE' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '02.03' As Cd_Grupo,")
        s.AppendLine("         'C03-VALES' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Pessoa.Nm_Pessoa As Nm_Item,")
        s.AppendLine("         Null As Valor1,")
        s.AppendLine("         Null As Valor2,")
        s.AppendLine("         Vale.Vl_Vale As Valor3")
        s.AppendLine("FROM     Vale")
        s.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        s.AppendLine("WHERE    Vale.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Vale.Cd_Caixa = @CdCaixa")
        s.AppendLine("")

        'Outros Creditos
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Other credits (02.90) are the divergences with nature 1, built like the other-debits
        ' section.
        s.AppendLine("SELECT   'DESCRIÇÃO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '02.90' As Cd_Grupo,")
        s.AppendLine("         'C90-OUTROS CRÉDITOS' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Substring(RTrim(Ds_DivergenciaCaixa) + ' - ' + RTrim(Ds_Divergencia),1,80) As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Vl_Divergencia As Valor3")
        s.AppendLine("FROM     DivergenciaCaixa")
        s.AppendLine("         INNER JOIN TipoDivergenciaCaixa On TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa = DivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        s.AppendLine("WHERE    Cd_Caixa = @CdCaixa")
        s.AppendLine("         And No_NaturezaDivergencia = 1")
        s.AppendLine("")

        'Cartas Frete
        s.AppendLine("INSERT INTO TempRelCaixa14 ")
        ' Cartas frete (03.01): a carta appears once per Recebimento linked through
        ' Cd_SequencialCartaFrete, and not at all without one. The label is the first 70
        ' characters of the client name, then the first 7 characters of the carta type in
        ' parentheses.
        s.AppendLine("SELECT   'DESCRICAO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VAL.LÍQUIDO' As Label4,")
        s.AppendLine("         '03.01' As Cd_Grupo,")
        s.AppendLine("         'CARTA(S) FRETE' As Nm_Grupo,")
        s.AppendLine("         10 As Cd_Item,")
        s.AppendLine("         Substring(Substring(Pessoa.Nm_Pessoa,1,70) + '(' + Substring(TipoCartaFrete.Nm_TipoCartaFrete,1,7) + ')',1,80) As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         CartaFrete.Vl_CartaFrete As Valor3")
        s.AppendLine("FROM     CartaFrete")
        s.AppendLine("         INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
        s.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CartaFrete.Cd_SequencialCartaFrete")
        s.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        s.AppendLine("WHERE    CartaFrete.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And CartaFrete.Cd_Caixa = @CdCaixa")
        s.AppendLine("ORDER BY Pessoa.Nm_Pessoa,")
        s.AppendLine("         TipoCartaFrete.Nm_TipoCartaFrete,")
        s.AppendLine("         CartaFrete.Ds_CartaFrete")
        s.AppendLine("")

        'Banco - Agen - Conta - Cheque - Data
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' Cheques (03.02) are receipts whose type has Fl_eCheque = 1. The group name is the
        ' upper-cased type name, so several cheque types share code 03.02 but form separate groups
        ' by name.
        s.AppendLine("SELECT   'BANCO           - AGEN - CONTA   - CHEQUE - DATA' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.02' As Cd_Grupo,")
        s.AppendLine("         Upper(TipoRecebimento.Nm_TipoRecebimento) As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        ' The label builds fixed-width columns to line up under Label1: bank name cut to 15,
        ' agency padded or cut to 4, account to 7, document id to 6, then the date in style 103
        ' (dd/mm/yyyy). Agency 12 becomes '12  '; a bank name shorter than 15 is not padded.
        ' Receipts whose Cd_BancoRec has no Banco row are dropped by the INNER JOIN.
        s.AppendLine("         SUBSTRING(Banco.Nm_Banco,1,15) + ' - ' +  Substring(Convert(Varchar,Recebimento.Cd_AgenciaRec) + SPACE(4),1,4) + ' - ' + Substring(Convert(Varchar,Recebimento.Cd_ContaRec) + SPACE(7),1,7) + ' - ' + Substring(Convert(Varchar,Recebimento.Nm_IdDocumentoRec) + SPACE(6),1,6) + ' - ' + CONVERT(Varchar, Recebimento.Dt_Recebimento,103)  As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TipoRecebimento.Fl_eCheque = 1")
        s.AppendLine("")

        'Banco - Agen - Conta - Data
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' Bank transfers (03.03) use the cheque label without the document id and select types
        ' with Fl_eTransferenciaBanco = 1.
        s.AppendLine("SELECT   'BANCO           - AGEN - CONTA   - DATA' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.03' As Cd_Grupo,")
        s.AppendLine("         'CREDITO BANCÁRIO' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         SUBSTRING(Banco.Nm_Banco,1,15) + ' - ' +  Substring(Convert(Varchar,Recebimento.Cd_AgenciaRec) + SPACE(4),1,4) + ' - ' + Substring(Convert(Varchar,Recebimento.Cd_ContaRec) + SPACE(7),1,7) + ' - ' + CONVERT(Varchar, Recebimento.Dt_Recebimento,103)  As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TipoRecebimento.Fl_eTransferenciaBanco = 1")
        s.AppendLine("")

        'Banco Cheque Troco Retornado
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' Returned troco cheques (03.04) are selected by Fl_eChequeTrocoRetornado = 1 and reuse
        ' the cheque label layout.
        s.AppendLine("SELECT   'BANCO           - AGEN - CONTA   - CHEQUE - DATA' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.04' As Cd_Grupo,")
        s.AppendLine("         'CHEQUE TROCO (RETORNO)' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         SUBSTRING(Banco.Nm_Banco,1,15) + ' - ' +  Substring(Convert(Varchar,Recebimento.Cd_AgenciaRec) + SPACE(4),1,4) + ' - ' + Substring(Convert(Varchar,Recebimento.Cd_ContaRec) + SPACE(7),1,7) + ' - ' + Substring(Convert(Varchar,Recebimento.Nm_IdDocumentoRec) + SPACE(6),1,6) + ' - ' + CONVERT(Varchar, Recebimento.Dt_Recebimento,103)  As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TipoRecebimento.Fl_eChequeTrocoRetornado = 1")
        s.AppendLine("")

        'Haver Emitido
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' Issued haver (03.05) reaches each Haver through No_RecebimentoEmitido and lists only
        ' receipts whose type has Ic_EHaverEmitido = 1. Each row is labelled with the haver date
        ' (dd/mm/yyyy) and code.
        s.AppendLine("SELECT   'DATA       - NUMERO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.05' As Cd_Grupo,")
        s.AppendLine("         'HAVER EMITIDO' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Convert(Varchar, Haver.Dt_Haver,103) + ' - ' + CONVERT(Varchar, Haver.Cd_Haver) As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Haver")
        s.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        s.AppendLine("                    And Recebimento.No_Recebimento = Haver.No_RecebimentoEmitido")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TipoRecebimento.Ic_EHaverEmitido = 1")
        s.AppendLine("")

        'Haver Recebido
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' Received haver (03.06) mirrors the issued section but joins through
        ' No_RecebimentoRecebido and tests Ic_EHaverRecebido.
        s.AppendLine("SELECT   'DATA       - NUMERO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.06' As Cd_Grupo,")
        s.AppendLine("         'HAVER RECEBIDO' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         Convert(Varchar, Haver.Dt_Haver,103) + ' - ' + CONVERT(Varchar, Haver.Cd_Haver) As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Haver")
        s.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        s.AppendLine("                    And Recebimento.No_Recebimento = Haver.No_RecebimentoRecebido")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TipoRecebimento.Ic_EHaverRecebido = 1")
        s.AppendLine("")

        'TEF
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' TEF receipts (03.07) count only TEF records with Ds_Status '0' and Ds_TipoOperacao
        ' 'CRT', both compared as strings.
        s.AppendLine("SELECT   'TIPO RECEBIMENTO - REDE       - TRANSACAO - AUTORIZAÇÃO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.07' As Cd_Grupo,")
        s.AppendLine("         'TEF' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        ' The type name is padded or cut to 16, the network to 10, the transaction to 12 and the
        ' authorization to 10; the last two are joined with no ' - ' between them.
        s.AppendLine("         SUBSTRING(TipoRecebimento.Nm_TipoRecebimento + SPACE(16),1,16) + ' - ' + Substring(Nm_Rede + Space(10),1,10) + ' - ' + Substring(CONVERT(Varchar,TEF.No_Transacao) + Space(12),1,12) + Substring(CONVERT(Varchar,TEF.No_Autorizacao) + Space(10),1,10)  As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN TEF On TEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        s.AppendLine("                    And TEF.No_Recebimento = Recebimento.No_Recebimento")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TEF.Ds_Status = '0'")
        s.AppendLine("         And TEF.Ds_TipoOperacao = 'CRT'")
        ' Grouping on the receipt number and value along with the shown fields merges TEF records
        ' that repeat the same transaction and authorization for one receipt into a single row.
        s.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        s.AppendLine("         Nm_Rede,")
        s.AppendLine("         Tef.No_Transacao,")
        s.AppendLine("         Tef.No_Autorizacao,")
        s.AppendLine("         Recebimento.No_Recebimento,")
        s.AppendLine("         Recebimento.Vl_Recebimento")
        s.AppendLine("")

        'TEF
        s.AppendLine("INSERT INTO TempRelCaixa14")
        ' The TECBAN section (03.08) is the TEF query run against the TECBAN table with the same
        ' status and operation filters.
        s.AppendLine("SELECT   'TIPO RECEBIMENTO - REDE       - TRANSACAO - AUTORIZAÇÃO' As Label1,")
        s.AppendLine("         '-' As Label2,")
        s.AppendLine("         '-' As Label3,")
        s.AppendLine("         'VALOR' As Label4,")
        s.AppendLine("         '03.08' As Cd_Grupo,")
        s.AppendLine("         'TECBAN' As Nm_Grupo,")
        s.AppendLine("         1 As Cd_Item,")
        s.AppendLine("         SUBSTRING(TipoRecebimento.Nm_TipoRecebimento + SPACE(16),1,16) + ' - ' + Substring(Nm_Rede + Space(10),1,10) + ' - ' + Substring(CONVERT(Varchar,TECBAN.No_Transacao) + Space(12),1,12) + Substring(CONVERT(Varchar,TECBAN.No_Autorizacao) + Space(10),1,10)  As Nm_Item,")
        s.AppendLine("         0 As Valor1,")
        s.AppendLine("         0 As Valor2,")
        s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
        s.AppendLine("FROM     Recebimento")
        s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        s.AppendLine("         INNER JOIN TECBAN On TECBAN.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        s.AppendLine("                    And TECBAN.No_Recebimento = Recebimento.No_Recebimento")
        s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        s.AppendLine("         And TecBan.Ds_Status = '0'")
        s.AppendLine("         And TecBan.Ds_TipoOperacao = 'CRT'")
        s.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
        s.AppendLine("         Nm_Rede,")
        s.AppendLine("         TecBan.No_Transacao,")
        s.AppendLine("         TecBan.No_Autorizacao,")
        s.AppendLine("         Recebimento.No_Recebimento,")
        s.AppendLine("         Recebimento.Vl_Recebimento")
        s.AppendLine("")

        'Demais Recebimentos 
        If Not IcSeraImpressoEmECF = True Or Contexto.EmpresaUsuariaBO.IcDetalharRecebimentosFechamentoCaixa Then

            ' In VB, = binds tighter than Not, so the test means Not (IcSeraImpressoEmECF = True).
            ' The section is added when the report is not for the ECF or when
            ' IcDetalharRecebimentosFechamentoCaixa is on. Section 03.09 lists each remaining
            ' receipt of the Caixa, grouped by upper-cased type name.
            s.AppendLine("INSERT INTO TempRelCaixa14")
            s.AppendLine("SELECT   'NUMERO' As Label1,")
            s.AppendLine("         '-' As Label2,")
            s.AppendLine("         '-' As Label3,")
            s.AppendLine("         'VALOR' As Label4,")
            s.AppendLine("         '03.09' As Cd_Grupo,")
            s.AppendLine("         UPPER(TipoRecebimento.Nm_TipoRecebimento) As Nm_Grupo,")
            s.AppendLine("         1 As Cd_Item,")
            s.AppendLine("         Recebimento.Nm_IdDocumentoRec  As Nm_Item,")
            s.AppendLine("         0 As Valor1,")
            s.AppendLine("         0 As Valor2,")
            s.AppendLine("         Recebimento.Vl_Recebimento As Valor3")
            s.AppendLine("FROM     Recebimento")
            s.AppendLine("         INNER JOIN TipoRecebimento ON Recebimento.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                   AND Recebimento.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
            s.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
            ' The NOT IN list gathers the receipts already shown in 03.01 to 03.08 by repeating
            ' their filters, so no receipt appears twice; type 5 is excluded just above. Inside
            ' each UNION branch, Recebimento refers to that branch's own FROM, not the outer row.
            ' Any change to an earlier 03.xx filter needs the same change in its branch here.
            s.AppendLine("         And (Not Recebimento.No_Recebimento In (SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     CartaFrete")
            s.AppendLine("                                                          INNER JOIN TipoCartaFrete On TipoCartaFrete.Cd_TipoCartaFrete = CartaFrete.Cd_TipoCartaFrete")
            s.AppendLine("                                                          INNER JOIN Recebimento ON Recebimento.Cd_SequencialCartaFrete = CartaFrete.Cd_SequencialCartaFrete")
            s.AppendLine("                                                          INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
            s.AppendLine("                                                 WHERE    CartaFrete.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And CartaFrete.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Recebimento")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                          INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TipoRecebimento.Fl_eCheque = 1")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Recebimento")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                          INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TipoRecebimento.Fl_eTransferenciaBanco = 1")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Recebimento")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                          INNER JOIN Banco ON Banco.Cd_Banco = Recebimento.Cd_BancoRec")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TipoRecebimento.Fl_eChequeTrocoRetornado = 1")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Haver")
            s.AppendLine("                                                          INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
            s.AppendLine("                                                                     And Recebimento.No_Recebimento = Haver.No_RecebimentoEmitido")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TipoRecebimento.Ic_EHaverEmitido = 1")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Haver")
            s.AppendLine("                                                          INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
            s.AppendLine("                                                                     And Recebimento.No_Recebimento = Haver.No_RecebimentoRecebido")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TipoRecebimento.Ic_EHaverRecebido = 1")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Recebimento")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                          INNER JOIN TEF On TEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                     And TEF.No_Recebimento = Recebimento.No_Recebimento")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TEF.Ds_Status = '0'")
            s.AppendLine("                                                          And TEF.Ds_TipoOperacao = 'CRT'")
            s.AppendLine("                                                 UNION")
            s.AppendLine("                                                 SELECT   Recebimento.No_Recebimento")
            s.AppendLine("                                                 FROM     Recebimento")
            s.AppendLine("                                                          INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                                    AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            s.AppendLine("                                                          INNER JOIN TECBAN On TECBAN.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            s.AppendLine("                                                                     And TECBAN.No_Recebimento = Recebimento.No_Recebimento")
            s.AppendLine("                                                 WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            s.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
            s.AppendLine("                                                          And TecBan.Ds_Status = '0'")
            s.AppendLine("                                                          And TecBan.Ds_TipoOperacao = 'CRT'))")
            s.AppendLine("")

        End If

        ' Returns every row of TempRelCaixa14 with no ORDER BY, so sorting by Cd_Grupo and Cd_Item
        ' is left to the consumer of the result.
        s.AppendLine("SELECT Label1,")
        s.AppendLine("       Label2,")
        s.AppendLine("       Label3,")
        s.AppendLine("       Label4,")
        s.AppendLine("       Cd_Grupo,")
        s.AppendLine("       Nm_Grupo,")
        s.AppendLine("       Cd_Item,")
        s.AppendLine("       Nm_Item,")
        s.AppendLine("       Valor1,")
        s.AppendLine("       Valor2,")
        s.AppendLine("       Valor3")
        s.AppendLine("FROM   TempRelCaixa14")

        ' The whole batch comes back as one string; when it is executed, the closing SELECT is the
        ' only statement that produces a rowset.
        Return s.ToString

    End Function

#End Region

#End Region

End Class
