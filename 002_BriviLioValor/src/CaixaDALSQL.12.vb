' Builds SQL Server batch text for the Caixa data layer: each Shared function appends lines to a
' StringBuilder and returns the finished string, and none of them runs anything against the
' database. Values reach the database only through named @ placeholders, which the caller must
' bind on its command before running the text. The one argument that changes the text itself is
' NoFazerEntrega, which picks one of two filters. The functions share no state, so they can be
' called in any order. Most are reports for one caixa, keyed by @CdPessoaUsuaria and @CdCaixa, and
' three write data: an emitted-document log row, a caixa's cash calculation mode, and the undoing
' of a receipt's link to its fuelings on cancellation.
Imports System.Text

Partial Class CaixaDALSQL

    ''' <summary>
    ''' Returns an insert-or-update batch for one LogDocumentoEmitidoECF row, keyed by user,
    ''' printer, emission date and COO. Calling it again with the same four key values updates that
    ''' row in place rather than adding a second one. The method arguments are not written into the
    ''' text; their values come only from the bound parameters.
    ''' </summary>
    Friend Shared Function _incluirOuAlterarLogDocumentoEmitidoECFSQL(CdPessoaUsuaria As Integer, NoImpressora As Integer, DtEmissao As Date, NoCOO As Long, _
                                                                       NoContadorGNF As Long, NoContadorGRG As Long, NoContadorCDC As Long, _
                                                                       DsTipoDocumento As String, DtInicio As Date, DtFim As Date, _
                                                                       IcSangria As Boolean, IcSuprimento As Boolean, _
                                                                       VlDocumento As Decimal, NoSerie As String) As String

        ' The batch has three statements that run in order. It inserts the row when its key is
        ' missing, then updates the row when the key exists, and then recomputes the row's
        ' checksum column.
        Dim SQL As New StringBuilder
        ' The existence test uses only the four key columns. Those columns are what later
        ' statements use to find the row again.
        SQL.AppendLine("If Not Exists (Select * From LogDocumentoEmitidoECF Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Impressora = @NoImpressora And Dt_Emissao = @DtEmissao And No_COO = @NoCOO)")
        SQL.AppendLine("INSERT INTO LogDocumentoEmitidoECF")
        SQL.AppendLine("           (Cd_PessoaUsuaria,")
        SQL.AppendLine("            No_Impressora,")
        SQL.AppendLine("            Dt_Emissao,")
        SQL.AppendLine("            No_COO,")
        SQL.AppendLine("            No_ContadorGNF,")
        SQL.AppendLine("            No_ContadorGRG,")
        SQL.AppendLine("            No_ContadorCDC,")
        SQL.AppendLine("            Ds_TipoDocumento,")
        SQL.AppendLine("            Dt_Inicio,")
        SQL.AppendLine("            Dt_Fim,")
        SQL.AppendLine("            Ic_Sangria,")
        SQL.AppendLine("            Ic_Suprimento,")
        SQL.AppendLine("            Vl_Documento)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria,")
        SQL.AppendLine("            @No_Impressora,")
        SQL.AppendLine("            @Dt_Emissao,")
        SQL.AppendLine("            @No_COO,")
        SQL.AppendLine("            @No_ContadorGNF,")
        SQL.AppendLine("            @No_ContadorGRG,")
        SQL.AppendLine("            @No_ContadorCDC,")
        SQL.AppendLine("            @Ds_TipoDocumento,")
        SQL.AppendLine("            @Dt_Inicio,")
        SQL.AppendLine("            @Dt_Fim,")
        SQL.AppendLine("            @Ic_Sangria,")
        SQL.AppendLine("            @Ic_Suprimento,")
        SQL.AppendLine("            @Vl_Documento)")
        SQL.AppendLine("")
        ' This runs after the insert, so a row inserted a moment earlier also passes this test. In
        ' that case it is updated with the same values in the same batch.
        SQL.AppendLine("If Exists (Select * From LogDocumentoEmitidoECF Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Impressora = @NoImpressora And Dt_Emissao = @DtEmissao And No_COO = @NoCOO)")
        SQL.AppendLine("Update LogDocumentoEmitidoECF")
        ' The four key columns are absent from SET, so an update never moves the row to another
        ' key.
        SQL.AppendLine("SET    Ds_TipoDocumento = @DsTipoDocumento")
        SQL.AppendLine("      ,Dt_Inicio = @DtInicio")
        SQL.AppendLine("      ,No_ContadorGNF = @NoContadorGNF")
        SQL.AppendLine("      ,No_ContadorGRG = @NoContadorGRG")
        SQL.AppendLine("      ,No_ContadorCDC = @NoContadorCDC")
        SQL.AppendLine("      ,Dt_Fim = @DtFim")
        SQL.AppendLine("      ,Ic_Sangria = @IcSangria")
        SQL.AppendLine("      ,Ic_Suprimento = @IcSuprimento")
        SQL.AppendLine("      ,Vl_Documento = @VlDocumento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Impressora = @NoImpressora")
        SQL.AppendLine("       And Dt_Emissao = @DtEmissao")
        SQL.AppendLine("       And No_COO = @NoCOO")
        SQL.AppendLine("")
        ' This statement comes last so that the checksum is computed from the column values stored
        ' by the insert or update above.
        SQL.AppendLine("Update LogDocumentoEmitidoECF")
        SQL.AppendLine("SET    No_CheckSumPAF = CheckSum('na67ca',Cd_PessoaUsuaria,Ds_TipoDocumento,Dt_Emissao,Dt_Fim,Dt_Inicio,Ic_Sangria,Ic_Suprimento,No_ContadorCDC,")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Impressora = @NoImpressora")
        SQL.AppendLine("       And Dt_Emissao = @DtEmissao")
        SQL.AppendLine("       And No_COO = @NoCOO")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Reads the opening date of one caixa, chosen by user and caixa code. If no caixa matches, the
    ''' query returns no rows, and the caller has to handle an empty result.
    ''' </summary>
    Friend Shared Function _obterDataDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  Dt_Abertura")
        SQL.AppendLine("From    Caixa")
        SQL.AppendLine("Where   Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And Cd_Caixa =@CdCaixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Sets the caixa's cash calculation mode from the company's sangria-collection flag, using an
    ''' UPDATE ... FROM with a join. A NULL flag counts as 0. For example, a flag of NULL or 0 gives
    ''' mode 1 and a flag of 1 gives mode 2. Because the join is an INNER JOIN, a caixa with no
    ''' matching EmpresaUsuaria row is left unchanged.
    ''' </summary>
    Friend Shared Function _atualizarModoCalculoDinheiroNoCaixaSQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("UPDATE Caixa")
        SQL.AppendLine("SET    No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = Case When IsNull(EmpresaUsuaria.Ic_UtilizaColetaDeSangria,0) = 0 Then 1 --RecebimentoEmDinheiroNosCupons")
        SQL.AppendLine("                                                                                                                          Else 2 --SangriasEmDinheiro")
        SQL.AppendLine("                                                                                                                          End")
        SQL.AppendLine("FROM Caixa")
        SQL.AppendLine("     INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        SQL.AppendLine("Where   Caixa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And Caixa.Cd_Caixa =@CdCaixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the raw Cd_Situacao of one caixa. The decision about whether that value means
    ''' open is left to the caller.
    ''' </summary>
    Friend Shared Function _verificarSeCaixaEstaAbertoSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  Cd_Situacao")
        SQL.AppendLine("From    Caixa")
        SQL.AppendLine("Where   Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And Cd_Caixa =@CdCaixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same query text as the function above, with the same two parameters. The caller
    ''' decides what each Cd_Situacao value means.
    ''' </summary>
    Friend Shared Function _verificarSeCaixaEstaAbertoOuFechadoSQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  Cd_Situacao")
        SQL.AppendLine("From    Caixa")
        SQL.AppendLine("Where   Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And Cd_Caixa =@CdCaixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Undoes a receipt's link to its fuelings on cancellation. Fuelings already settled
    ''' (Ic_Baixado = 1) keep their receipt, which is switched to cash. Unsettled ones release the
    ''' receipt and it is deleted, unless a settled fueling still keeps it.
    ''' </summary>
    Friend Shared Function _atualizarAbastecimentoERecebimentoDoCancelamentoSQL(CdPessoaUsuaria As Integer, NoRecebimento As Integer) As String

        Dim SQL As New StringBuilder
        ' The unsettled fueling is captured before any of the updates below run. If no unsettled
        ' fueling has this receipt, the variable stays NULL, the final delete test finds nothing,
        ' and the Recebimento row is kept.
        SQL.AppendLine("Declare @Cd_Abastecimento as integer")
        SQL.AppendLine("Set     @Cd_Abastecimento = (Select Cd_Abastecimento From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento = @NoRecebimento And Ic_Baixado = 0)")
        SQL.AppendLine("")
        ' The updates in this batch never change Ic_Baixado or No_Recebimento on Abastecimento.
        ' Because of that, each repeated Exists test gives the same answer it gave at the start of
        ' the batch.
        SQL.AppendLine("If Exists (Select * From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento = @NoRecebimento And Ic_Baixado = 1)")
        SQL.AppendLine("UpDate Recebimento")
        SQL.AppendLine("Set    Cd_TipoRecebimento = 5 --Dinheiro")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")
        SQL.AppendLine("")
        ' Only TEF transactions in andamento 11 or 12 that are not pre-receipts are detached. A
        ' NULL Ic_PreRecebimento counts as not a pre-receipt.
        SQL.AppendLine("If Exists (Select * From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento = @NoRecebimento And Ic_Baixado = 0)")
        SQL.AppendLine("UpDate TransacaoTEF")
        SQL.AppendLine("Set    No_Recebimento = NULL")
        SQL.AppendLine("Where  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And TransacaoTEF.No_Recebimento = @NoRecebimento")
        SQL.AppendLine("       And TransacaoTEF.No_AndamentoTransacaoTEF In (11,12)")
        SQL.AppendLine("       And ISNULL(TransacaoTEF.Ic_PreRecebimento,0) = 0")
        SQL.AppendLine("")
        ' The WHERE clause does not filter on Ic_Baixado, so the POS marking is cleared on every
        ' fueling of this receipt, settled ones included. For example, take receipt 7 with a
        ' settled fueling A and an unsettled fueling B. Its type is switched, its TEF link is
        ' cleared, A and B both lose their POS marks, and the delete below is skipped because A is
        ' settled.
        SQL.AppendLine("If Exists (Select * From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento = @NoRecebimento And Ic_Baixado = 0)")
        SQL.AppendLine("UpDate Abastecimento")
        SQL.AppendLine("Set    Ic_MarcadoPOS = 0")
        SQL.AppendLine("      ,Dt_TimeOutMarcadoPOS = NULL")
        SQL.AppendLine("      ,Cd_FuncionarioRecebeu = NULL")
        SQL.AppendLine("      ,Ds_IdentificadorTerminalTEF = NULL")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")
        SQL.AppendLine("")
        ' The test uses the fueling captured at the start, not No_Recebimento, so the delete
        ' depends on that one row still being unsettled, and on no settled fueling keeping the receipt.
        SQL.AppendLine("If Exists (Select * From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And Cd_Abastecimento = @Cd_Abastecimento And Ic_Baixado = 0)")
        SQL.AppendLine("   And Not Exists (Select * From Abastecimento Where Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento = @NoRecebimento And Ic_Baixado = 1)")
        SQL.AppendLine("Delete From Recebimento")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Recebimento = @NoRecebimento")
        SQL.AppendLine("")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Totals the caixa's receipts per receipt-type group. Each row's No_Percentual is the group's
    ''' sum divided by the caixa's total, times 100, then converted to two decimals. For example, a
    ''' group summing 150 in a caixa totalling 600 gives 25.00.
    ''' </summary>
    Friend Shared Function _consultarTipoRecebimentoDaVendaNoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  GrupoTipoRecebimento.Ds_GrupoTipoRecebimento,")
        SQL.AppendLine("        Convert(Decimal(10,2),Sum(Recebimento.Vl_Recebimento)) As Vl_Recebimento,")
        ' The correlated total is keyed by Recebimento.Cd_Caixa. That is why Cd_Caixa appears in
        ' the GROUP BY even though the WHERE already limits the query to one caixa.
        SQL.AppendLine("        Convert(Decimal(10,2), (Sum(Recebimento.Vl_Recebimento)/(Select Sum(Vl_Recebimento) From Recebimento As Vl_RecebimentoTotal Where Vl_RecebimentoTotal.Cd_PessoaUsuaria = @CdPessoaUsuaria And Vl_RecebimentoTotal.Cd_Caixa = Recebimento.Cd_Caixa)) * 100)  As No_Percentual,")
        SQL.AppendLine("        (Select Sum(Vl_Recebimento) From Recebimento As Vl_RecebimentoTotal Where Vl_RecebimentoTotal.Cd_PessoaUsuaria = @CdPessoaUsuaria And Vl_RecebimentoTotal.Cd_Caixa = Recebimento.Cd_Caixa) As Vl_TotalRecebimento")
        SQL.AppendLine("From    Recebimento")
        SQL.AppendLine("        INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                  AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("        INNER JOIN GrupoTipoRecebimento  On GrupoTipoRecebimento.Cd_GrupoTipoRecebimento = TipoRecebimento.Cd_GrupoTipoRecebimento")
        SQL.AppendLine("Where   Recebimento.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("        And Recebimento.Cd_Caixa = @CdCaixa")
        ' Because the WHERE fixes the caixa, this grouping yields one row per group description.
        SQL.AppendLine("Group By GrupoTipoRecebimento.Ds_GrupoTipoRecebimento,")
        SQL.AppendLine("         Recebimento.Cd_Caixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns one row per sangria with its receipt-type name. The caixa's sangria total is
    ''' repeated on every row.
    ''' </summary>
    Friend Shared Function _consultarSangriaDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Nm_TipoRecebimento,")
        SQL.AppendLine("       Vl_Sangria,")
        ' The total subquery has no join to TipoRecebimento. It therefore adds up every sangria of
        ' the caixa, including any whose type the outer INNER JOIN drops.
        SQL.AppendLine("       (Select Sum(Vl_Sangria) From Sangria As SangriaTotal")
        SQL.AppendLine("        Where  SangriaTotal.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("               And SangriaTotal.Cd_Caixa = Sangria.Cd_Caixa) As Vl_TotalSangria")
        SQL.AppendLine("From   Sangria")
        SQL.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 AND TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        SQL.AppendLine("Where  Sangria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Sangria.Cd_Caixa = @CdCaixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Lists the caixa's supply receipts, which are the rows with Ic_Suprimento = 1. Each row
    ''' carries the sum of all those supplies.
    ''' </summary>
    Friend Shared Function _consultarSuprimentoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        ' Cheque-change receipt types get a composite label: at most the first 20 characters of
        ' the type name, then the document id, bank and agency. For example, "CHEQUE TROCO:123 -
        ' BCO:1 - C/C:456". Every other type shows only its right-trimmed name.
        SQL.AppendLine("SELECT  Case When TipoRecebimento.Fl_eChequeTroco = 1 then Substring(RTrim(TipoRecebimento.Nm_TipoRecebimento),1,20) + ':' + Recebimento.Nm_IdDocumentoRec + ' - BCO:' + Cast(Recebimento.Cd_BancoRec As Varchar) + ' - C/C:' +  Cast(Recebimento.Cd_AgenciaRec As Varchar)")
        SQL.AppendLine("             Else RTrim(TipoRecebimento.Nm_TipoRecebimento)")
        SQL.AppendLine("        End As Nm_TipoRecebimento,")
        SQL.AppendLine("        Recebimento.Vl_Recebimento,")
        SQL.AppendLine("       (Select Sum(Vl_Recebimento) From Recebimento As RecebimentoTotal ")
        SQL.AppendLine("        Where  RecebimentoTotal.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("               And RecebimentoTotal.Cd_Caixa = Recebimento.Cd_Caixa")
        ' Matching on the row's own Ic_Suprimento, which the WHERE fixes at 1, keeps the total
        ' limited to supply receipts.
        SQL.AppendLine("               And RecebimentoTotal.Ic_Suprimento = Recebimento.Ic_Suprimento) As Vl_RecebimentoTotal")
        SQL.AppendLine("FROM    Recebimento")
        SQL.AppendLine("        INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                                  AND TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        SQL.AppendLine("        LEFT JOIN ChequeTroco On ChequeTroco.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And ChequeTroco.No_RecebimentoSuprimento = Recebimento.No_Recebimento")
        SQL.AppendLine("WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And Recebimento.Ic_Suprimento = 1")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Totals the caixa's sales notes of types 104 and 105 with NFe status 0, 1 or 4, for either
    ''' counter sales or deliveries. The filter that NoFazerEntrega adds means at most one row comes
    ''' back. For example, two delivery notes of 100 and 50 in a caixa whose notes total 600 give
    ''' 150, 'ENTREGA' and 25.00.
    ''' </summary>
    Friend Shared Function _consultarAtendimentoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer, NoFazerEntrega As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Sum(Vl_Total) As Vl_Valor,")
        SQL.AppendLine("       Case IsNULL(Ic_FazerEntrega,0) When 0 Then 'BALCAO'")
        SQL.AppendLine("                                      When 1 Then  'ENTREGA'")
        SQL.AppendLine("       End As Ds_Descricao,")
        ' The divisor adds up every NotaSaida of the caixa, without the type and status filters
        ' applied to the outer rows.
        SQL.AppendLine("       Convert(Decimal(10,2), (Sum(NotaSaida.Vl_Total)/(Select Sum(Vl_Total) From NotaSaida As NotaSaidaTotal Where NotaSaidaTotal.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria And NotaSaidaTotal.Cd_Caixa = NotaSaida.Cd_Caixa)) * 100)  As No_Percentual,")
        SQL.AppendLine("       (Select Sum(Vl_Entrega) From  NotaSaida As NotaSaidaTotal ")
        SQL.AppendLine("        Where  NotaSaidaTotal.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("               And NotaSaidaTotal.Cd_Caixa =  NotaSaida.Cd_Caixa")
        ' Inside the group, Max of the grouped delivery flag is that flag itself. So this subquery
        ' sums Vl_Entrega over all of the caixa's notes that have the same flag as the row.
        SQL.AppendLine("               And IsNULL(NotaSaidaTotal.Ic_FazerEntrega,0) =  Max(IsNULL(NotaSaida.Ic_FazerEntrega,0))) As Vl_Entrega")
        SQL.AppendLine("From   NotaSaida")
        SQL.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And NotaSaida.Cd_TipoNF In (104,105)")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        ' A value of 0 selects counter sales. Any other value selects notes whose delivery flag is
        ' 1, and a NULL flag is treated as 0 in both filters.
        If NoFazerEntrega = 0 Then
            SQL.AppendLine("      And IsNULL(Ic_FazerEntrega,0) = 0")
        Else
            SQL.AppendLine("      And IsNULL(Ic_FazerEntrega,0) = 1")
        End If
        SQL.AppendLine("Group By IsNULL(NotaSaida.Ic_FazerEntrega,0),")
        SQL.AppendLine("         NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("         NotaSaida.Cd_Caixa")
        Return SQL.ToString

    End Function

    Friend Shared Function _consultarVendaDosAbastecimentoDoCaixaSQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Abastecimento.Cd_Bico,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       ItemNotaSaida.Vl_UnitVenda,")
        SQL.AppendLine("       Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        ' Each item line is rounded to two decimals before the lines are summed. For example,
        ' 10.456 L at 5.79 comes to 60.54024, which counts as 60.54.
        SQL.AppendLine("       Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As Vl_TotalPorBico,")
        ' The total subquery covers every fueling-linked item of the caixa with status 0, 1 or 4.
        ' That same figure is repeated on every row.
        SQL.AppendLine("       (Select Sum(Round(ItemNotaSaidaTotal.Qt_Unidade * ItemNotaSaidaTotal.Vl_UnitVenda,2))")
        SQL.AppendLine("        From   ItemNotaSaida As ItemNotaSaidaTotal")
        SQL.AppendLine("               INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaidaTotal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                   And NotaSaida.Cd_TipoNF = ItemNotaSaidaTotal.Cd_TipoNF")
        SQL.AppendLine("                                   And NotaSaida.No_Nota = ItemNotaSaidaTotal.No_Nota")
        SQL.AppendLine("               INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaidaTotal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                       And Abastecimento.Cd_Abastecimento = ItemNotaSaidaTotal.Cd_Abastecimento")
        SQL.AppendLine("               INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaidaTotal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And Produto.Cd_Produto = ItemNotaSaidaTotal.Cd_Produto")
        SQL.AppendLine("         Where NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("               And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("               And NotaSaida.No_StatusNFe In (0,1,4)) As Vl_Total")
        SQL.AppendLine("From   ItemNotaSaida")
        SQL.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                            And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        SQL.AppendLine("Group by Abastecimento.Cd_Bico,")
        SQL.AppendLine("         Produto.Nm_Produto,")
        ' Abastecimento.Vl_Preco is also a grouping key, so fuelings with the same nozzle and sale
        ' price but different pump prices come out as separate rows.
        SQL.AppendLine("         Abastecimento.Vl_Preco,")
        SQL.AppendLine("         NotaSaida.Cd_PessoaUsuaria,")
        SQL.AppendLine("         NotaSaida.Cd_Caixa,")
        SQL.AppendLine("         ItemNotaSaida.Vl_UnitVenda")

        Return SQL.ToString

    End Function

    Friend Shared Function _consultarAfericoesDoCaixaSQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Abastecimento.Cd_Bico,")
        SQL.AppendLine("        Produto.Nm_Produto,")
        SQL.AppendLine("        Abastecimento.Vl_Preco As Vl_UnitVenda,")
        SQL.AppendLine("        Sum(Abastecimento.Qt_Litros) As Qt_Unidade,")
        ' Row values are computed as litres times price, each fueling rounded to two decimals. For
        ' example, 2 L at 5.00 gives 10.00.
        SQL.AppendLine("        Sum(Round(Abastecimento.Qt_Litros * Abastecimento.Vl_Preco,2)) As Vl_TotalPorBico,")
        ' The overall total sums each fueling's stored Vl_Total rather than the litres-times-price
        ' figure used for the rows, so it can differ from the sum of the row values.
        SQL.AppendLine("        (Select Sum(Round(AbastecimentoTotal.Vl_Total,2))")
        SQL.AppendLine("         From   Abastecimento As AbastecimentoTotal             ")
        SQL.AppendLine("                INNER JOIN Produto On Produto.Cd_PessoaUsuaria = AbastecimentoTotal.Cd_PessoaUsuaria")
        SQL.AppendLine("                                  And Produto.Cd_Produto = AbastecimentoTotal.Cd_Produto")
        SQL.AppendLine("          Where AbastecimentoTotal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                And AbastecimentoTotal.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("				And AbastecimentoTotal.Ic_Afericao = 1) As Vl_Total")
        SQL.AppendLine("From   Abastecimento ")
        SQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Produto.Cd_Produto = Abastecimento.Cd_Produto")
        SQL.AppendLine("Where  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And Abastecimento.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("        And Abastecimento.Ic_Afericao = 1")
        SQL.AppendLine("Group by Abastecimento.Cd_Bico,")
        SQL.AppendLine("         Produto.Nm_Produto,")
        SQL.AppendLine("         Abastecimento.Vl_Preco,")
        SQL.AppendLine("         Abastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Abastecimento.Cd_Caixa")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Lists the caixa's non-cancelled sales of products with Fl_VendBomba = 0, which excludes
    ''' products flagged for sale at the pump. Rows are sorted by group name and then product name.
    ''' </summary>
    Friend Shared Function _consultarVendaAgrupadoPorProdutoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("        Convert(Decimal(10,2),Sum(ItemNotaSaida.Qt_Unidade)) As Qt_Unidade,")
        SQL.AppendLine("       ItemNotaSaida.Vl_UnitVenda As Vl_UnitVenda,")
        SQL.AppendLine("        Convert(Decimal(10,2),Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))) As Vl_Total")
        SQL.AppendLine("FROM   ItemNotaSaida")
        SQL.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("                            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("       INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And Produto.Fl_VendBomba = 0")
        SQL.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        ' The unit sale price is part of the grouping key, so a product sold at two prices appears
        ' as two rows. Cd_Produto is also a key, which keeps apart different products that share a
        ' name.
        SQL.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("         Produto.Nm_Produto,")
        SQL.AppendLine("         Produto.Cd_Produto,")
        SQL.AppendLine("         ItemNotaSaida.Vl_UnitVenda")
        SQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("         Produto.Nm_Produto")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns at most 10 rows, ordered by the summed sale value from highest to lowest. Rows tied
    ''' at tenth place are cut in no defined order, since the query does not use WITH TIES.
    ''' </summary>
    Friend Shared Function _consultarOs10ProdutoMaisDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  Top 10")
        SQL.AppendLine("        Produto.Nm_Produto,")
        SQL.AppendLine("        ItemNotaSaida.Vl_UnitVenda,")
        SQL.AppendLine("        Convert(Decimal(10,2),ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        SQL.AppendLine("        Convert(Decimal(10,2),Sum(Round(ItemNotaSaida.Qt_Unidade * Vl_UnitVenda,2))) As Vl_Venda")
        SQL.AppendLine("FROM    ItemNotaSaida")
        SQL.AppendLine("        INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("                             And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                           And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        SQL.AppendLine("Group by  Produto.Nm_Produto,")
        SQL.AppendLine("          ItemNotaSaida.Vl_UnitVenda,")
        ' Grouping by the item quantity as well makes each distinct quantity its own row. For
        ' example, two sales of 1 unit at 4.50 become a single row with Qt_Unidade 1.00 and
        ' Vl_Venda 9.00.
        SQL.AppendLine("          ItemNotaSaida.Qt_Unidade")
        SQL.AppendLine("ORDER BY  Sum(Round(ItemNotaSaida.Qt_Unidade * Vl_UnitVenda,2)) Desc")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Totals the caixa's non-cancelled sales per product group, ordered by group name. Unlike the
    ''' per-product report above, pump products are included here.
    ''' </summary>
    Friend Shared Function _consultarVendaPorGrupoDeProdutoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select GrupoProduto.Nm_GrupoProduto,")
        SQL.AppendLine("       Convert(Decimal(10,2),Sum(ItemNotaSaida.Qt_Unidade)) As Qt_Unidade,")
        SQL.AppendLine("       Convert(Decimal(10,2),Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))) As Vl_Total")
        SQL.AppendLine("FROM   ItemNotaSaida")
        SQL.AppendLine("       INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                      And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("                      And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        SQL.AppendLine("       INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And NotaSaida.Ic_Cancelada = 0")
        SQL.AppendLine("       And NotaSaida.No_StatusNFe In (0,1,4)")
        SQL.AppendLine("GROUP BY GrupoProduto.Nm_GrupoProduto")
        SQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Lists the caixa's non-cancelled notes with Cd_TipoVenda from 10 to 19, both ends included,
    ''' and status 0, 1 or 4.
    ''' </summary>
    Friend Shared Function _consultarVendaACreditoDoCaixaSQL(CdPessoaUsuaria As Integer, CdCaixa As Integer) As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("Select  No_Nota,")
        SQL.AppendLine("        Pessoa.Nm_Pessoa,")
        SQL.AppendLine("        NotaSaida.Vl_TotalLiquido")
        SQL.AppendLine("FROM    NotaSaida")
        ' The LEFT JOIN keeps notes whose customer has no Pessoa row. Such notes show a NULL name,
        ' and SQL Server sorts those NULLs first in this ascending order.
        SQL.AppendLine("        LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = NotaSaida.Cd_Pessoa")
        SQL.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("        And NotaSaida.Cd_Caixa = @CdCaixa")
        SQL.AppendLine("        And Cd_TipoVenda BETWEEN 10 And 19")
        SQL.AppendLine("        And NotaSaida.Ic_Cancelada = 0")
        SQL.AppendLine("        And NotaSaida.No_StatusNFe In (0,1,4)")
        SQL.AppendLine("ORDER BY Pessoa.Nm_Pessoa,")
        SQL.AppendLine("        NotaSaida.No_Nota")
        Return SQL.ToString

    End Function

End Class
