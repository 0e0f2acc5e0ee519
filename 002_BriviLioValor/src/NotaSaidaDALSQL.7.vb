' Builds T-SQL batch texts for the NotaSaida data layer and returns them as strings for other code
' to run. Most values enter through @ placeholders that the caller must bind. Some numbers are
' written straight into the text, and comma-separated note lists pass through _listaDeNumerosSQL
' first. The functions share no state, since each fills its own StringBuilder. They cover
' resetting a note and moving it to another caixa, updating header fields, spreading a discount
' over the items, queries for type-104 notes that are still unbilled, and linking those items to a
' billing note.
Imports BriviLio.Valor.Comum

Partial Friend Class NotaSaidaDALSQL

    Friend Shared Function _excluirItemNotaSaidaETrocarCaixaDaNotaSaidaSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        CdCaixa As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("-- Exclui todos os recebimentos se existir")
        ' Drops a temp table left in the same session by an earlier run, so the following SELECT
        ' INTO does not fail because the table already exists.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeCancelada') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeCancelada")

        ' Copies the receipt keys into a temp table first. The RecebimentoNotaSaida rows are the
        ' only link from the note to its receipts, and once they are deleted, VendaCartao and
        ' Recebimento could no longer be found through the note.
        sql.AppendLine("Select RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("      ,RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("INTO   #RecebimentoDeNFCeCancelada")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        ' Only receipts of a note whose No_StatusNFe is 0 are captured. For any other status the
        ' temp table stays empty, and the three deletes below remove nothing.
        sql.AppendLine("                  And NotaSaida.No_StatusNFe =").Append(0)
        sql.AppendLine("Where  RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota = @NoNota")
        sql.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")

        sql.AppendLine("")
        ' The link rows are removed first, then card sales, then the receipts themselves. Each
        ' delete joins on the captured (Cd_PessoaUsuaria, No_Recebimento) pairs, not on the note.
        sql.AppendLine("Delete RecebimentoNotaSaida")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeCancelada.No_Recebimento  = RecebimentoNotaSaida.No_Recebimento")

        sql.AppendLine("")
        sql.AppendLine("Delete VendaCartao")
        sql.AppendLine("From   VendaCartao")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeCancelada.No_Recebimento  = VendaCartao.No_Recebimento")

        sql.AppendLine("")
        sql.AppendLine("Delete Recebimento")
        sql.AppendLine("From   Recebimento")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Recebimento.No_Recebimento")

        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeCancelada') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeCancelada")

        sql.AppendLine("")
        ' Runs before the item delete because it finds the Abastecimento rows through
        ' ItemNotaSaida.Cd_Abastecimento. After the items are gone, these rows would stay marked
        ' as baixado.
        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    Ic_Baixado = 0")
        sql.AppendLine("      ,Nm_ComputadorMarcou = NULL")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("Where  ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("       And ItemNotaSaida.No_Nota = @NoNota")

        sql.AppendLine("")
        sql.AppendLine("-- Exclui todos os ItemNotaSaida que da nota em questão onde vai ser trocado o caixa")
        sql.AppendLine("Delete From ItemNotaSaida")
        sql.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And ItemNotaSaida.No_Nota = @NoNota")

        sql.AppendLine("")
        ' Zeroes the totals and progress and clears the customer, vehicle, empenho and
        ' observation. This leaves the header consistent with a note that now has no items.
        sql.AppendLine("UpDate  NotaSaida")
        sql.AppendLine("Set     Cd_Caixa = @CdCaixa")
        sql.AppendLine("       ,No_AndamentoVenda = 0")
        sql.AppendLine("       ,Vl_Total = 0")
        sql.AppendLine("       ,Vl_TotalLiquido = 0")
        sql.AppendLine("       ,Cd_Pessoa = NULL")
        sql.AppendLine("       ,Cd_Veiculo = NULL")
        sql.AppendLine("       ,Id_Empenho = NULL")
        sql.AppendLine("       ,Nm_Observacao = NULL")
        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

    Friend Shared Function _trocarCaixaDaNotaSaidaAnteriorParaCaixaAtualSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        CdCaixa As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UpDate  NotaSaida")
        ' Adicionar caixa corrente
        sql.AppendLine("Set     Cd_Caixa = @CdCaixa")
        sql.AppendLine("       ,No_AndamentoVenda = 0")
        sql.AppendLine("       ,Vl_Total = 0")
        sql.AppendLine("       ,Vl_TotalLiquido = 0")
        sql.AppendLine("       ,Cd_Pessoa = NULL")
        sql.AppendLine("       ,Cd_Veiculo = NULL")
        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

    Friend Shared Function _atualizaIcIntregarNotaSaidaSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        IcFazerEntrega As Boolean,
        Optional CdTransportador As Integer = -1) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UpDate  NotaSaida")
        sql.AppendLine("Set     Ic_FazerEntrega = @IcFazerEntrega")
        If CdTransportador = 0 Then
            sql.AppendLine("   ,Cd_Transportador = NULL")
        ElseIf CdTransportador > 0 Then
            sql.AppendLine("   ,Cd_Transportador = @CdTransportador")
        End If
        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Writes customer, delivery flag, para-viagem flag and person type onto one note, all through
    ''' @ placeholders.
    ''' </summary>
    Friend Shared Function _atualizaClienteNaNotaSaidaSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        CdPessoa As Integer,
        IcFazerEntrega As Boolean,
        IcParaViagem As Boolean,
        NoTipoPessoa As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UpDate  NotaSaida")
        sql.AppendLine("Set     Cd_Pessoa = @CdPessoa")
        sql.AppendLine("       ,Ic_FazerEntrega = @IcFazerEntrega")
        sql.AppendLine("       ,Ic_ParaViagem = @IcParaViagem")
        sql.AppendLine("       ,No_TipoPessoa = @NoTipoPessoa")
        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Spreads a total discount over the note's items. Each item first gets the same percentage off
    ''' its table price. Any cent still missing after rounding goes to one item, and the total is
    ''' then stored on the header. Unlike the other builders, the key values are written into the
    ''' batch as literals and assigned to local T-SQL variables.
    ''' </summary>
    Friend Shared Function _ratearDescontaNoItemNotaSaidaSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        VlDesconto As Decimal) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine(" -- Parametros")
        sql.AppendLine("DECLARE @Cd_PessoaUsuaria As Integer")
        sql.AppendLine("DECLARE @Cd_TipoNF As Integer")
        sql.AppendLine("DECLARE @No_Nota As Integer")
        sql.AppendLine("DECLARE @Vl_Desconto As Money")
        sql.AppendLine("")
        sql.Append("SET @Cd_PessoaUsuaria =").Append(CdPessoaUsuaria)
        sql.AppendLine("")
        sql.Append("SET @Cd_TipoNF =").Append(CdTipoNF)
        sql.AppendLine("")
        sql.Append("SET @No_Nota = ").Append(NoNota)
        sql.AppendLine("")
        ' Decimal.ToString can produce a comma as the decimal separator, which T-SQL would
        ' misread. The replace turns a value such as 12,5 into the literal 12.5.
        sql.Append("SET @Vl_Desconto =").Append(VlDesconto.ToString.Replace(",", "."))
        sql.AppendLine("")

        sql.AppendLine("-- Declarações")
        sql.AppendLine("DECLARE @Vl_Total As Decimal(13,4)")
        sql.AppendLine("DECLARE @Tx_Desconto As Decimal(7,4)")
        sql.AppendLine("DECLARE @Vl_DescontoPasso1 As Money")
        sql.AppendLine("DECLARE @No_ItemPasso2 As Integer")
        sql.AppendLine("DECLARE @Vl_DescontoPasso2 As Money")

        sql.AppendLine("")
        sql.AppendLine("-- Guarda o total líquido em variável")
        sql.AppendLine("SELECT @Vl_Total = NotaSaida.Vl_Total")
        sql.AppendLine("FROM   NotaSaida")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("	   And No_Nota = @No_Nota")

        sql.AppendLine("")
        sql.AppendLine("-- Calcula o desconto")
        ' Turns the amount into a percentage of the header total, held as Decimal(7,4). For
        ' example, a discount of 0.01 on a total of 2.00 gives 0.5000.
        sql.AppendLine("SET @Tx_Desconto = @Vl_Desconto / @Vl_Total * 100")

        sql.AppendLine("")
        sql.AppendLine("-- Aplica o desconto no preço de venda")
        sql.AppendLine("UPDATE ItemNotaSaida")
        ' Both the price update and the Vl_DescontoItem update below start from Vl_UnitTabela.
        ' Because of that, their order does not matter and running the batch twice does not
        ' compound the discount. Per unit, 1.00 at 0.5000% gives Round(0.005,3) = 0.005, so the
        ' unit price becomes 0.995.
        sql.AppendLine("SET    Vl_UnitVenda = Vl_UnitTabela - Round((Vl_UnitTabela * @Tx_Desconto) / 100,3)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("	   And No_Nota = @No_Nota")

        sql.AppendLine("")
        sql.AppendLine("-- Atualiza o desconto no ItemNotaSaida")
        sql.AppendLine("UPDATE ItemNotaSaida")
        sql.AppendLine("SET    Vl_DescontoItem = Round((Vl_UnitTabela * @Tx_Desconto) / 100,3)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("	   And No_Nota = @No_Nota")

        sql.AppendLine("")
        sql.AppendLine("-- Calcula o desconto concedido")
        ' Measures the discount actually achieved as the header total minus the item lines, each
        ' rounded to 2 places. For two items of quantity 1 at 0.995, each line rounds to 1.00, so
        ' step one achieved 2.00 - 2.00 = 0.00.
        sql.AppendLine("SELECT @Vl_DescontoPasso1 = @Vl_Total - Sum(Convert(Decimal(12,3),Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda, 2)))")
        sql.AppendLine("FROM   ItemNotaSaida")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("	   And No_Nota = @No_Nota")

        sql.AppendLine("")
        sql.AppendLine("-- Calcula o desconto que falta")
        ' The shortfall is what step one lost to rounding. In the example it is 0.01 - 0.00 =
        ' 0.01.
        sql.AppendLine("SET @Vl_DescontoPasso2 = @Vl_Desconto - @Vl_DescontoPasso1")

        sql.AppendLine("")
        sql.AppendLine("-- Encontra o menor item para aplicar o desconto no passo 2")
        ' Picks the item with the smallest Qt_Unidade, so the correction per unit is as large as
        ' possible. When several items tie on quantity, any one of them may be chosen.
        sql.AppendLine("SET @No_ItemPasso2 = (SELECT TOP 1 No_Item")
        sql.AppendLine("                      FROM   ItemNotaSaida")
        sql.AppendLine("                      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("					         And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("                             And No_Nota = @No_Nota")
        sql.AppendLine("                      ORDER BY Qt_Unidade)")

        sql.AppendLine("")
        sql.AppendLine("-- Atualizar o desconto no passo 2")
        sql.AppendLine("UPDATE ItemNotaSaida")
        ' Takes the shortfall from that item's unit price, divided by its quantity: 0.995 -
        ' Round(0.01 / 1, 3) = 0.985. Its line then rounds to 0.99 and the note totals 1.99. The
        ' @Vl_DescontoPasso2 > 0 condition means only a shortfall is corrected, and an excess from
        ' step one is left as it is.
        sql.AppendLine("SET    Vl_UnitVenda = Vl_UnitVenda - Round(@Vl_DescontoPasso2 / Qt_Unidade,3)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("	   And No_Nota = @No_Nota")
        sql.AppendLine("	   And No_Item = @No_ItemPasso2")
        sql.AppendLine("       And @Vl_DescontoPasso2 > 0 ")

        sql.AppendLine("-- Atualizar o valor do desconto na Nota")
        ' Stores the requested amount, not the computed one, as the note's discount.
        sql.AppendLine("UPDATE NotaSaida")
        sql.AppendLine("SET    Vl_Desconto = @Vl_Desconto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("        And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("        And No_Nota = @No_Nota")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    Friend Shared Function _atualizaAndamentoEntregaNotaSaidaSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer,
        NoAndamentoEntrega As Enumerador.NoAndamentoEntrega) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UpDate  NotaSaida")
        sql.AppendLine("Set     No_AndamentoEntrega = @NoAndamentoEntrega")
        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the transporter's name for one note. The LEFT JOINs to Caixa, Pessoa and Bairro add
    ''' no columns and filter nothing.
    ''' </summary>
    Friend Shared Function _obterNomeDoEntragadorNoPedidoSQL(
        CdPessoaUsuaria As Integer,
        CdTipoNF As Integer,
        NoNota As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")

        sql.AppendLine("       Transportador.Nm_Pessoa As Nm_Transportador")

        sql.AppendLine("FROM   NotaSaida")

        sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                 And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")

        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")

        sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")

        ' When the note has no Cd_Transportador, this join still keeps the row, and
        ' Nm_Transportador comes back NULL.
        sql.AppendLine("       LEFT JOIN Pessoa As Transportador On Transportador.Cd_Pessoa = NotaSaida.Cd_Transportador")

        ' This is the only inner join. A note without a matching TipoNF row returns no row at all,
        ' which differs from a NULL name.
        sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")

        sql.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("        And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists type-104 notes with status 1 or 4 whose items are not yet linked to a billing note.
    ''' The optional filters are added as extra And clauses after the fixed Where. Rows start from
    ''' ItemNotaSaida, so Distinct folds the one-row-per-item join back to one row per note.
    ''' </summary>
    Friend Shared Function _consultarNfceSemEmissaoDeNfeSQL(
     CdPessoaUsuaria As Integer,
     CdProduto As Integer,
     DtEmissaoInicial As Date,
     DtEmissaoFinal As Date,
     CdCliente As Integer,
     NoNota As Integer,
     IcVendaAcredito As Boolean,
     DsListNotaSaida As String) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select Distinct")
        sql.AppendLine("       NotaSaida.Cd_TipoNF,")
        sql.AppendLine("       NotaSaida.No_Nota,")
        sql.AppendLine("       NotaSaida.Dt_Emissao,")
        sql.AppendLine("       NotaSaida.Vl_Total,")
        ' The correlated count covers all items of the note, even when CdProduto narrows which
        ' notes match. So a note with 3 items, one of which is the chosen product, still reports
        ' Qt_Itens = 3.
        sql.AppendLine("      (Select Count(No_Item)")
        sql.AppendLine("       From   ItemNotaSaida As QtItemNotaSaida")
        sql.AppendLine("       Where  QtItemNotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("              And QtItemNotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF ")
        sql.AppendLine("              And QtItemNotaSaida.No_Nota = ItemNotaSaida.No_Nota) As Qt_Itens")
        sql.AppendLine("From ItemNotaSaida")
        sql.AppendLine("     INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto ")
        sql.AppendLine("     INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                          And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                          And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("     LEFT JOIN Cliente On Cliente.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Cliente.Cd_Cliente = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        ' The credit flag splits notes by Cd_TipoVenda: below 20 when it is True, and 20 or more
        ' when it is False.
        If IcVendaAcredito Then
            sql.AppendLine("       And NotaSaida.Cd_TipoVenda < 20")
        Else
            sql.AppendLine("       And NotaSaida.Cd_TipoVenda >= 20")
        End If

        sql.AppendLine("       And NotaSaida.No_StatusNFe IN(1,4)")

        sql.AppendLine("       And NotaSaida.Cd_TipoNF =").Append(104)

        ' In Visual Basic, Nothing compares equal to String.Empty, so a null list also skips the
        ' exclusion. A non-empty list goes through _listaDeNumerosSQL, which throws on any entry
        ' that is not an integer.
        If DsListNotaSaida <> String.Empty Then
            sql.AppendLine("       And Not NotaSaida.No_Nota In(").Append(_listaDeNumerosSQL(DsListNotaSaida)).Append(")")
        End If

        sql.AppendLine("       And ItemNotaSaida.Cd_TipoNFFaturamento Is NULL")
        sql.AppendLine("       And ItemNotaSaida.No_NotaFaturamento Is NULL")

        ' The flag starts True and is only ever set to True. Because of that, every optional
        ' filter below is joined with And onto the fixed Where.
        Dim icSqlVendaVazio As Boolean = True

        If NoNota <> 0 Then

            If Not icSqlVendaVazio Then
                sql.AppendLine("WHERE    ")
                icSqlVendaVazio = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("NotaSaida.No_Nota=@NoNota")

        End If

        ' A customer code of 0 does not mean "any customer". It limits the result to notes with no
        ' Cd_Pessoa at all.
        If CdCliente <> 0 Then

            If Not icSqlVendaVazio Then
                sql.AppendLine("WHERE    ")
                icSqlVendaVazio = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("NotaSaida.Cd_Pessoa=@CdCliente")
        Else
            If Not icSqlVendaVazio Then
                sql.AppendLine("WHERE    ")
                icSqlVendaVazio = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("NotaSaida.Cd_Pessoa Is NULL")
        End If

        ' Nothing for Date is Date.MinValue, so the range applies only when both ends are set.
        ' Converting Dt_Emissao to Date drops the time, which makes the final day inclusive.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then

            If Not icSqlVendaVazio Then
                sql.AppendLine("WHERE    ")
                icSqlVendaVazio = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("Convert(Date,NotaSaida.Dt_Emissao) Between @DtEmissaoInicial And @DtEmissaoFinal")
        End If

        If CdProduto <> 0 Then

            If Not icSqlVendaVazio Then
                sql.AppendLine("WHERE    ")
                icSqlVendaVazio = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("ItemNotaSaida.Cd_Produto = @CdProduto")

        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Finds the notes of one type tied to a given Cd_ContaAReceber. All three values come from @
    ''' placeholders.
    ''' </summary>
    Friend Shared Function _consultarNotaDeContaAReceberSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select NotaSaida.Cd_TipoNF,")
        sql.AppendLine("       NotaSaida.No_Nota")
        sql.AppendLine("From   NotaSaida")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists type-104 notes with Cd_TipoVenda 11 to 19, status 1 or 4, still unbilled and without a
    ''' receivable, ordered by number. Customer, billing date and note number are written as
    ''' literals only when they are positive or set. Only the emission range uses placeholders.
    ''' </summary>
    Friend Shared Function _consultarNfceAFaturarSQL(
                                                   DtEmissaoInicial As Date,
                                                   DtEmissaoFinal As Date,
                                                   DtFaturamento As Date,
                                                   CdCliente As Integer,
                                                   NoNota As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Select Cd_TipoNF,")
        sql.AppendLine("       No_Nota,")
        sql.AppendLine("       Dt_Emissao,")
        sql.AppendLine("       Dt_Vencimento,")
        sql.AppendLine("       Vl_Total,")
        sql.AppendLine("       Vl_TotalLiquido,")
        sql.AppendLine("       Cd_Veiculo,")
        sql.AppendLine("       Nm_Observacao,")
        sql.AppendLine("       No_Requisicao,")
        sql.AppendLine("       Nm_Motorista,")
        sql.AppendLine("       Ds_Pedido")
        sql.AppendLine("From   NotaSaida")
        sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = 104")
        sql.AppendLine("       And Cd_TipoVenda Between 11 And 19")
        sql.AppendLine("       And No_StatusNFe IN (1, 4)")
        ' ISNULL makes a NULL Ic_Faturado count as not billed. The automatic billing query below
        ' compares with 0 directly, so it skips NULL rows.
        sql.AppendLine("       And ISNULL(Ic_Faturado, 0) = 0")
        sql.AppendLine("       And Cd_ContaAReceber Is NULL")
        sql.AppendLine("       And Cd_Operacao = 10")
        If CdCliente > 0 Then
            sql.Append("       And Cd_Destinatario = ").AppendLine(CdCliente)
        End If
        ' Date.MinValue means no filter. Otherwise only notes whose billing date, without its
        ' time, equals the given day are kept.
        If DtFaturamento <> Date.MinValue Then
            sql.Append("         And CONVERT(Date, NotaSaida.Dt_Faturamento) = CONVERT(Date, '").Append(DtFaturamento).AppendLine("')")
        End If
        If NoNota > 0 Then
            sql.Append("       And No_Nota = ").AppendLine(NoNota)
        End If

        ' AndAlso applies the range only when both dates differ from Date.MinValue.
        If DtEmissaoInicial <> Nothing AndAlso DtEmissaoFinal <> Nothing Then
            sql.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtEmissaoInicial And @DtEmissaoFinal")
        End If

        sql.AppendLine("ORDER BY No_Nota")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Totals unbilled type-104 credit notes with Cd_TipoVenda 10 to 19 for automatic billing. It
    ''' produces one row per customer, billing date, due date and charging portfolio, with the note
    ''' count and the sum of Vl_TotalLiquido. The inner joins leave out notes whose recipient has no
    ''' Cliente, Pessoa, GrupoCliente or CarCob row.
    ''' </summary>
    Friend Shared Function _consultarNFCeParaFaturamentoAutomaticoSQL(DtFaturamento As Date, CdGrupoCliente As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   NotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("         NotaSaida.Cd_Pessoa,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("         Count(1) As Qt_Notas,")
        sql.AppendLine("         Sum(NotaSaida.Vl_TotalLiquido) As Vl_Total,")
        sql.AppendLine("         Convert(Date, NotaSaida.Dt_Faturamento) As Dt_Faturamento,")
        sql.AppendLine("         Convert(Date,NotaSaida.Dt_Vencimento) As Dt_Vencimento,")
        sql.AppendLine("		 CarCob.Cd_CarCob,")
        sql.AppendLine("		 CarCob.Nm_CarCob")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN Cliente On NotaSaida.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                    And NotaSaida.Cd_Destinatario = Cliente.Cd_Cliente")
        sql.AppendLine("         INNER JOIN Pessoa On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")

        sql.AppendLine("		 INNER JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = Cliente.Cd_GrupoCliente")
        sql.AppendLine("		 INNER JOIN CarCob On CarCob.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CarCob.Cd_CarCob = Cliente.Cd_CarCob")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.Append("         And NotaSaida.Cd_TipoNF = ").AppendLine(CStr(104))
        sql.AppendLine("         And NotaSaida.Ic_Faturado = 0")
        sql.AppendLine("         And NotaSaida.Cd_ContaAReceber IS NULL")
        sql.AppendLine("         And NotaSaida.Cd_TipoVenda Between 10 And 19")
        sql.AppendLine("         And Cliente.No_RestricaoDeVenda <> 3")
        sql.AppendLine("         And NotaSaida.No_StatusNFe IN (1,4)")

        ' Unlike the equality filter above, this takes every note billed up to and including the
        ' given day.
        If DtFaturamento <> Date.MinValue Then
            sql.Append("         And CONVERT(Date, NotaSaida.Dt_Faturamento) <= CONVERT(Date, '").Append(DtFaturamento).AppendLine("')")
        End If

        ' A group code of 0 or less means every group. A positive code is written as a literal.
        If CdGrupoCliente > 0 Then
            sql.Append("         And Cliente.Cd_GrupoCliente = ").AppendLine(CdGrupoCliente)
        End If

        sql.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("         NotaSaida.Cd_Pessoa,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("         NotaSaida.Dt_Faturamento,")
        sql.AppendLine("         Convert(Date,NotaSaida.Dt_Vencimento),")
        sql.AppendLine("		 CarCob.Cd_CarCob,")
        sql.AppendLine("		 CarCob.Nm_CarCob")
        sql.AppendLine("ORDER BY Pessoa.Nm_Pessoa,")
        sql.AppendLine("         NotaSaida.Dt_Faturamento,")
        sql.AppendLine("         Dt_Vencimento")

        Return sql.ToString

    End Function

    Friend Shared Function _salvarXMLSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UpDate NotaSaida")
        sql.AppendLine("Set    Ds_XML =@DsXML")
        sql.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF =@CdTipoNF")
        sql.AppendLine("       And No_Nota =@NoNota")

        Return sql.ToString

    End Function

    Friend Shared Function _associarNfANFCeSQL(ByVal ListNoNotaNfce As String) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update     ItemNotaSaida")
        sql.AppendLine("Set        Cd_TipoNFFaturamento = @CdTipoNF")
        sql.AppendLine("          ,No_NotaFaturamento = @NoNota")
        sql.AppendLine("FROM       ItemNotaSaida")
        sql.AppendLine("WHERE      ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("           And ItemNotaSaida.Cd_TipoNF = ").Append(104)
        sql.AppendLine("           And ItemNotaSaida.No_Nota In (").Append(_listaDeNumerosSQL(ListNoNotaNfce)).Append(")")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list so that only integer text reaches the SQL. For example, "
    ''' 12, 7 " becomes "12,7", and "-3" is kept because NumberStyles.Integer allows a sign.
    ''' </summary>
    Private Shared Function _listaDeNumerosSQL(lista As String) As String

        Dim numeros As New System.Collections.Generic.List(Of String)

        For Each item As String In lista.Split(","c)
            ' Parsing with the invariant culture makes the result independent of machine settings.
            ' An empty entry, such as from "1,,2" or a trailing comma, throws FormatException, and
            ' a value beyond Integer throws OverflowException, so no SQL is built.
            Dim numero As Integer = Integer.Parse(item.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
            numeros.Add(numero.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next

        Return String.Join(",", numeros)

    End Function

    Friend Shared Function _associarNFeDaFaturaNaNFCeSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE ItemNotaSaida")
        sql.AppendLine("SET    Cd_TipoNFFaturamento = ").Append(103)
        sql.AppendLine("      ,No_NotaFaturamento = @NoNFe")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = ").Append(104)
        sql.AppendLine("	   And No_Nota  = @NoNFCe")
        sql.AppendLine("	   And No_Item  = @NoItemNFce")
        ' An item that is already linked is left alone, and the statement then affects zero rows.
        ' A repeated call therefore cannot move the item to a different NFe.
        sql.AppendLine("	   And No_NotaFaturamento Is NULL")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns how far one note's sale prices fall below the current product prices, as a single
    ''' value.
    ''' </summary>
    Friend Shared Function _obterDiferencaPrecoTabelaNoItemNotaSaidaSQL() As String

        Dim sql As New System.Text.StringBuilder

        ' Each line is rounded to 2 places before summing. For quantity 2, Vl_Preco 5.00 and sale
        ' price 4.50, the result is 10.00 - 9.00 = 1.00. IsNull turns a NULL result into 0, which
        ' happens when the note has no items.
        sql.AppendLine("Select IsNull(Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * PrecoProduto.Vl_Preco, 2)) - Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda, 2)), 0) As Vl_DiferencaPrecoTabela")
        sql.AppendLine("From  NotaSaida")
        sql.AppendLine("      INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                         And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' Through this LEFT JOIN, an item without a PrecoProduto row gives a NULL Vl_Preco. That
        ' NULL is ignored by the first Sum, while the item's sale value still counts in the
        ' second.
        sql.AppendLine("      LEFT JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                             And PrecoProduto.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("WHERE NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("      And NotaSaida.No_Nota = @NoNota")

        Return sql.ToString

    End Function

End Class
