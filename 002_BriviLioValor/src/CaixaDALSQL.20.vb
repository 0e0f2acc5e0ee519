' Builds T-SQL batches for one cash register row, identified by @CdPessoaUsuaria and @CdCaixa. The
' batches report mismatches, correct data and set flags on NotaSaida, ItemNotaSaida, Recebimento,
' RecebimentoNotaSaida, Abastecimento, Kardex and TransacaoTEF. Each shared function only
' assembles text with a StringBuilder and returns it; nothing here opens a connection, so the
' caller must run the text and bind every parameter it names. Some batches return result sets and
' others only update or delete. The methods share no state, so they can be called in any order.
' Three batches create # temporary tables, which live per connection session, and drop any
' leftover copy first.
Imports System.Text

Partial Friend Class CaixaDALSQL

  ''' <summary>
  ''' Lists notes of types 104 or 105 in NFe statuses 0, 1 or 4, excluding Cd_TipoVenda 12, whose
  ''' total plus Vl_Entrega differs from the sum of their linked receipts. ORDER BY 1 sorts the
  ''' result by No_Nota.
  ''' </summary>
  Friend Shared Function _verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("--Conferencia valor do recebimento com valor da nota fiscal")
    _sql.AppendLine("SELECT   NotaSaida.No_Nota,")
    _sql.AppendLine("         (NotaSaida.Vl_TotalLiquido + NotaSaida.Vl_Entrega) As Vl_TotalLiquidoDaNota,")
    _sql.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento), 0) As Vl_TotalDoRecebimento")
    _sql.AppendLine("FROM NotaSaida")
    ' The LEFT JOINs keep notes with no receipt. Sum then sees only NULL and IsNull turns it into
    ' 0, so such a note is listed whenever its own total exceeds 0.01.
    _sql.AppendLine("         LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                                       And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("                                       And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("         LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                              And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
    _sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("         And NotaSaida.Cd_TipoVenda <> 12")
    _sql.AppendLine("         And NotaSaida.Cd_TipoNF IN (104,105)")
    _sql.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
    _sql.AppendLine("GROUP BY NotaSaida.No_Nota,")
    _sql.AppendLine("         NotaSaida.Vl_TotalLiquido,")
    _sql.AppendLine("         NotaSaida.Vl_Frete,")
    _sql.AppendLine("         NotaSaida.Vl_Entrega")
    ' Abs makes the test two-sided, and only a gap strictly greater than 0.01 counts. Example:
    ' Vl_TotalLiquido 100.00 plus Vl_Entrega 5.00 gives 105.00. Receipts of 104.99 leave a gap of
    ' 0.01 and the note is not listed; receipts of 104.98 leave 0.02 and it is.
    _sql.AppendLine("HAVING Abs((NotaSaida.Vl_TotalLiquido + NotaSaida.Vl_Entrega) - IsNull(Sum(Recebimento.Vl_Recebimento), 0)) > 0.01")
    _sql.AppendLine("ORDER BY 1")
    Return _sql.ToString
  End Function

  Friend Shared Function _atualizarSangriaCaixaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("UpDate Caixa")
    _sql.AppendLine("Set    Vl_SobraSangria = @VlSobraSangria")
    _sql.AppendLine("      ,Vl_FaltaSangria = @VlFaltaSangria")
    _sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Counts this register's notes in NFe statuses 2, 3 or 5 and sums their Vl_Total. With no
  ''' matching note the single row still comes back, with 0 for the count but NULL for the sum, so
  ''' whoever reads Vl_TotalCancelamento must expect DBNull.
  ''' </summary>
  Friend Shared Function _totalCupomCanceladoSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("Select COUNT(*) As Qt_CupomCancelado,")
    _sql.AppendLine("      SUM(NotaSaida.Vl_Total) As Vl_TotalCancelamento")
    _sql.AppendLine("From  NotaSaida")
    _sql.AppendLine("Where NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("      And NotaSaida.Cd_Caixa =@CdCaixa")
    _sql.AppendLine("      And NotaSaida.No_StatusNFe IN (2,3,5)")
    Return _sql.ToString()
  End Function

  ''' <summary>
  ''' One batch of seven UPDATE statements sets Ic_Sincronizado = 1 on records reached from this
  ''' register's notes, plus its TransacaoTEF rows directly. Each statement filters on NotaSaida or
  ''' Cd_Caixa, not on the flag itself. So the statements do not depend on each other's order, and
  ''' rerunning the batch gives the same result.
  ''' </summary>
  Friend Shared Function _ressincronizarTodosRegistrosDoCaixaSQL() As String
    Dim _sql As New StringBuilder
    ' Kardex rows are reached only through ItemNotaSaida.Cd_Kardex, so a Kardex row not referenced
    ' by an item of these notes keeps its flag.
    _sql.AppendLine("UPDATE Kardex")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' Same path as Kardex but through ItemNotaSaida.Cd_Abastecimento. Abastecimento rows carrying
    ' this Cd_Caixa that no item points at are left untouched.
    _sql.AppendLine("UPDATE Abastecimento")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' The INNER JOIN to Kardex limits this to items that point at an existing Kardex row; items
    ' without one are not flagged. The leading tabs in these lines are only whitespace to SQL
    ' Server.
    _sql.AppendLine("UPDATE ItemNotaSaida")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine(vbTab & "                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine(vbTab & "     INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine(vbTab & "                And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' Joining ItemNotaSaida means a note with no items is not flagged. A note with several items
    ' matches several times, which does not matter because the value written is the constant 1.
    _sql.AppendLine("UPDATE NotaSaida")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine(vbTab & "                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' Receipts are reached only through RecebimentoNotaSaida, so a receipt with no link to a note
    ' of this register is not flagged by this statement.
    _sql.AppendLine("UPDATE Recebimento")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' Link rows are flagged only when their receipt also exists, because of the INNER JOIN to
    ' Recebimento.
    _sql.AppendLine("UPDATE RecebimentoNotaSaida")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("                  And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' TransacaoTEF carries Cd_Caixa itself, so it is flagged without going through notes,
    ' including transactions never tied to a note.
    _sql.AppendLine("UPDATE TransacaoTEF")
    _sql.AppendLine("SET    Ic_Sincronizado = 1")
    _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")

    Return _sql.ToString
  End Function

  ''' <summary>
  ''' For each note of this register, deletes the last item when it has the same product and
  ''' quantity as the previous item and accounts for the whole gap between item sum and
  ''' Vl_TotalLiquido. Example: Vl_TotalLiquido 30.00 with items 1 = 10.00, 2 = 20.00 and 3 = 20.00,
  ''' where items 2 and 3 share Cd_Produto and Qt_Unidade. That gives Vl_SomaItens 50.00 and
  ''' Vl_Diferenca 20.00, equal to item 3, so item 3 is deleted.
  ''' </summary>
  Friend Shared Function _excluirUltimoItemDuplicadoNoFechamentoDoCaixaSQL() As String
    Dim _sql As New StringBuilder
    ' Dropping first lets the batch run again on the same connection, where a # table left by an
    ' earlier run would make SELECT ... INTO fail.
    _sql.AppendLine("if object_id('tempdb..#ConferenciaNotaEItem') is not null")
    _sql.AppendLine("   drop table #ConferenciaNotaEItem")
    _sql.AppendLine("")
    _sql.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
    _sql.AppendLine("   drop table #ItemExcluir")
    _sql.AppendLine("")
    _sql.AppendLine("SELECT NotaSaida.Cd_PessoaUsuaria,")
    _sql.AppendLine("       NotaSaida.Cd_TipoNF,")
    _sql.AppendLine("       NotaSaida.No_Nota,")
    _sql.AppendLine("       NotaSaida.Vl_TotalLiquido,")
    ' Each item is rounded to two places before summing, the same way Vl_UltimoItem is computed
    ' later, so Vl_Diferenca compares like with like. A note with no items gets NULL here and in
    ' No_UltimoItem.
    _sql.AppendLine("      (SELECT Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As Vl_SomaItens,")
    _sql.AppendLine("      (SELECT Max(No_Item)")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As No_UltimoItem")
    _sql.AppendLine("INTO   #ConferenciaNotaEItem")
    _sql.AppendLine("FROM   Caixa")
    _sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
    _sql.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("")
    ' Notes whose rounded totals agree need no correction and are dropped from the work table. A
    ' note with NULL Vl_SomaItens fails the equality and stays, but its NULL difference later
    ' keeps it out of the DELETE.
    _sql.AppendLine("DELETE")
    _sql.AppendLine("FROM   #ConferenciaNotaEItem")
    _sql.AppendLine("WHERE  Round(Vl_TotalLiquido,2) = Round(Vl_SomaItens,2)")
    _sql.AppendLine("")
    _sql.AppendLine("SELECT Cd_PessoaUsuaria,")
    _sql.AppendLine("       Cd_TipoNF,")
    _sql.AppendLine("       No_Nota,")
    _sql.AppendLine("       No_UltimoItem,")
    ' Item sum minus note total, so an extra item shows up as a positive gap equal to its own
    ' rounded value.
    _sql.AppendLine("       Round(Vl_SomaItens - Vl_TotalLiquido,2) As Vl_Diferenca,")
    _sql.AppendLine("      (SELECT Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
    _sql.AppendLine("              And ItemNotaSaida.No_item = No_UltimoItem) As Vl_UltimoItem,")
    ' CHECKSUM over Cd_Produto and Qt_Unidade lets the DELETE test whether the last and previous
    ' items repeat product and quantity; the unit price is not part of it.
    _sql.AppendLine("      (SELECT CHECKSUM(ItemNotaSaida.Cd_Produto,ItemNotaSaida.Qt_Unidade) ")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
    _sql.AppendLine("              And ItemNotaSaida.No_item = No_UltimoItem) As No_CheckSumUltimoItem,")
    _sql.AppendLine("      (SELECT Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
    ' The previous item is taken as No_UltimoItem - 1. If no item has that number, these
    ' subqueries give NULL, the checksum equality fails and the last item is kept.
    _sql.AppendLine("              And ItemNotaSaida.No_item = (No_UltimoItem -1)) As Vl_PenultimoItem,")
    _sql.AppendLine("      (SELECT CHECKSUM(ItemNotaSaida.Cd_Produto,ItemNotaSaida.Qt_Unidade) ")
    _sql.AppendLine("       FROM   ItemNotaSaida")
    _sql.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
    _sql.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
    _sql.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
    _sql.AppendLine("              And ItemNotaSaida.No_item = (No_UltimoItem - 1)) As No_CheckSumPenultimoItem")
    _sql.AppendLine("INTO   #ItemExcluir")
    _sql.AppendLine("FROM   #ConferenciaNotaEItem")
    _sql.AppendLine("")
    ' At most one item per note is removed per run, the one numbered No_UltimoItem, and only when
    ' both conditions hold. The note header and its Vl_TotalLiquido are not changed.
    _sql.AppendLine("DELETE ItemNotaSaida")
    _sql.AppendLine("FROM   #ItemExcluir")
    _sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = #ItemExcluir.Cd_PessoaUsuaria")
    _sql.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = #ItemExcluir.Cd_TipoNF")
    _sql.AppendLine("                  And ItemNotaSaida.No_Nota = #ItemExcluir.No_Nota")
    _sql.AppendLine("                  And ItemNotaSaida.No_Item = #ItemExcluir.No_UltimoItem")
    _sql.AppendLine("WHERE  #ItemExcluir.Vl_Diferenca = #ItemExcluir.Vl_UltimoItem")
    _sql.AppendLine("       And #ItemExcluir.No_CheckSumUltimoItem = #ItemExcluir.No_CheckSumPenultimoItem")
    _sql.AppendLine("")
    ' Final cleanup leaves no # tables on the session for the next batch.
    _sql.AppendLine("if object_id('tempdb..#ConferenciaNotaEItem') is not null")
    _sql.AppendLine("   drop table #ConferenciaNotaEItem")
    _sql.AppendLine("")
    _sql.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
    _sql.AppendLine("   drop table #ItemExcluir")
    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Sums Vl_Total of this register's Abastecimento rows with Ic_Baixado = 0. IsNull returns 0
  ''' instead of NULL when none match, so the caller always gets one numeric row.
  ''' </summary>
  Friend Shared Function _obterAbatecimentoPendentePorCaixaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("-- Abastecimentos pendentes")
    _sql.AppendLine("SELECT  IsNull(Sum(Abastecimento.Vl_Total),0)  As Vl_Total")
    _sql.AppendLine("FROM   Abastecimento")
    _sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("       And Abastecimento.Ic_Baixado = 0")
    _sql.AppendLine("")
    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Returns at most one message row with the total of this register's receipts that meet three
  ''' conditions. Each came through TransacaoTEF with No_AndamentoTransacaoTEF 11 or 12, has a
  ''' nonzero Ic_PreRecebimento, and is linked to no note. An empty result means nothing is pending.
  ''' </summary>
  Friend Shared Function _consultarPreRecebimentoPendenteDoCaixaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("if object_id('tempdb..#PreRecebimentoPendenteDoCaixa') is not null")
    _sql.AppendLine("   drop table #PreRecebimentoPendenteDoCaixa")
    _sql.AppendLine("")
    _sql.AppendLine("CREATE Table #PreRecebimentoPendenteDoCaixa (Ds_Divergencia Varchar(1000))")
    _sql.AppendLine("")
    ' The aggregate has no GROUP BY, so it always inserts exactly one row. When nothing matches,
    ' Sum is NULL and, under SQL Server's default setting, the concatenated message becomes NULL
    ' too. That row is then removed by the IS NOT NULL filter below.
    _sql.AppendLine("INSERT INTO #PreRecebimentoPendenteDoCaixa")
    _sql.AppendLine("SELECT   Distinct")
    _sql.AppendLine("         'EXISTE UM TOTAL DE : R$ ' + Convert(varchar,Sum(Recebimento.Vl_Recebimento)) + ' DE PRÉ-RECEBIMENTO QUE NÃO FORAM USADO' As Ds_Divergencia")
    _sql.AppendLine("FROM     TransacaoTEF")
    _sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
    _sql.AppendLine("                    And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento ")
    ' The LEFT JOIN plus the IS NULL test keeps only receipts that have no RecebimentoNotaSaida
    ' row.
    _sql.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
    _sql.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
    _sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
    _sql.AppendLine(vbTab & vbTab & " And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
    _sql.AppendLine("         And RecebimentoNotaSaida.No_Recebimento IS NULL")
    _sql.AppendLine("         And TransacaoTEF.Ic_PreRecebimento <> 0")
    _sql.AppendLine("")
    _sql.AppendLine("SELECT   Distinct ")
    _sql.AppendLine("         Ds_Divergencia")
    _sql.AppendLine("FROM     #PreRecebimentoPendenteDoCaixa")
    _sql.AppendLine("WHERE    Ds_Divergencia IS NOT NULL")
    ' The drop runs after the SELECT has produced its result set, so the caller still reads the
    ' message.
    _sql.AppendLine("if object_id('tempdb..#PreRecebimentoPendenteDoCaixa') is not null")
    _sql.AppendLine("   drop table #PreRecebimentoPendenteDoCaixa")

    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Same message pattern as _consultarPreRecebimentoPendenteDoCaixaSQL, but for receipts with
  ''' Tp_DocDebito 20 and Ic_Suprimento 0, where NULL counts as 0. The receipt's Abastecimento must
  ''' also have Ic_Baixado 0 and no note may use the receipt. The NULL-sum row is again removed by
  ''' the final IS NOT NULL filter, so an empty result means nothing is pending.
  ''' </summary>
  Friend Shared Function _consultarPreAbastecimentoPendenteDoCaixaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("if object_id('tempdb..#PreAbastecimentoPendenteDoCaixa') is not null")
    _sql.AppendLine("          drop table #PreAbastecimentoPendenteDoCaixa")
    _sql.AppendLine("")
    _sql.AppendLine("CREATE Table #PreAbastecimentoPendenteDoCaixa (Ds_Divergencia Varchar(1000))")
    _sql.AppendLine("")
    _sql.AppendLine("INSERT INTO #PreAbastecimentoPendenteDoCaixa")
    _sql.AppendLine("Select   Distinct")
    _sql.AppendLine("         'EXISTE UM TOTAL DE : R$ ' + Convert(varchar,Sum(Recebimento.Vl_Recebimento)) + ' DE PRÉ-ABASTECIMENTO QUE NÃO FORAM GERADO NOTA' As Ds_Divergencia")
    _sql.AppendLine("FROM     Abastecimento")
    _sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
    _sql.AppendLine(vbTab & vbTab & "                        AND TransacaoTEF.No_Recebimento = Abastecimento.No_Recebimento")
    _sql.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
    _sql.AppendLine("                               AND Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
    _sql.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
    _sql.AppendLine("                   AND RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
    _sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
    _sql.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
    _sql.AppendLine(vbTab & vbTab & " And Abastecimento.Ic_Baixado = 0")
    _sql.AppendLine("         And RecebimentoNotaSaida.No_Recebimento IS NULL")
    _sql.AppendLine("")
    _sql.AppendLine("SELECT   Distinct")
    _sql.AppendLine("         Ds_Divergencia")
    _sql.AppendLine(" FROM     #PreAbastecimentoPendenteDoCaixa")
    _sql.AppendLine(" WHERE    Ds_Divergencia IS NOT NULL")
    _sql.AppendLine("")
    _sql.AppendLine(" if object_id('tempdb..#PreAbastecimentoPendenteDoCaixa') is not null")
    _sql.AppendLine(" drop table #PreAbastecimentoPendenteDoCaixa")
    _sql.AppendLine("")

    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Sets Ic_PreRecebimento to 0 on this register's TransacaoTEF rows that match an Abastecimento
  ''' on both No_Recebimento and Cd_Abastecimento. The rows must also have andamento 11 or 12 and a
  ''' receipt no note uses. A row cleared here no longer passes the Ic_PreRecebimento &lt;&gt; 0
  ''' test in _consultarPreRecebimentoPendenteDoCaixaSQL.
  ''' _consultarPreAbastecimentoPendenteDoCaixaSQL does not read that flag, so it can still count
  ''' the receipt.
  ''' </summary>
  Friend Shared Function _corrigirPreAbasteciementoQueEstaComoPreRecebimentoSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("UpDate TransacaoTEF")
    _sql.AppendLine("Set    Ic_PreRecebimento = 0")
    _sql.AppendLine("FROM   TransacaoTEF")
    _sql.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
    _sql.AppendLine(vbTab & "                          And Recebimento.No_Recebimento = TransacaoTEF.No_Recebimento")
    _sql.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
    _sql.AppendLine("                                And Abastecimento.No_Recebimento = TransacaoTEF.No_Recebimento")
    _sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "And Abastecimento.Cd_Abastecimento = TransacaoTEF.Cd_Abastecimento")
    _sql.AppendLine(vbTab & "   LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
    _sql.AppendLine("                                     And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
    _sql.AppendLine("")
    _sql.AppendLine("Where  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       And Recebimento.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("       And RecebimentoNotaSaida.No_Recebimento Is NULL")
    ' Only a flag of exactly 1 is changed; NULL is read as 0 and left alone.
    _sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 1")
    _sql.AppendLine("        And (TransacaoTEF.No_AndamentoTransacaoTEF =11")
    _sql.AppendLine(vbTab & vbTab & "     Or TransacaoTEF.No_AndamentoTransacaoTEF =12)")
    _sql.AppendLine("")
    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Returns No_Nota once per receipt link for this register's notes with Cd_TipoVenda of 21 or
  ''' more. The INNER JOIN drops notes without receipts, and with no DISTINCT a note linked to
  ''' several receipts appears once per link.
  ''' </summary>
  Friend Shared Function _verificarSeExisteNotaSaidaParaAjustarPreRecebimentoSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("SELECT NotaSaida.No_Nota")
    _sql.AppendLine("FROM   NotaSaida")
    _sql.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    _sql.AppendLine("                                      AND RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    _sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "      AND RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
    _sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("       AND NotaSaida.Cd_Caixa = @CdCaixa")
    _sql.AppendLine("       AND NotaSaida.Cd_TipoVenda >= 21")
    _sql.AppendLine("")
    Return _sql.ToString
  End Function

  ''' <summary>
  ''' Counts this register's notes of types 104 or 105 whose No_AndamentoVenda is not 3. A NULL
  ''' andamento makes the comparison unknown, so such notes are not counted, and no match yields 0.
  ''' </summary>
  Friend Shared Function _verificarSeExisteNotaComAndamentoDiferenteDeConcluidaSQL() As String
    Dim _sql As New StringBuilder
    _sql.AppendLine("Select Count(No_Nota)")
    _sql.AppendLine("From NotaSaida")
    _sql.AppendLine("Where NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    _sql.AppendLine("      And NotaSaida.Cd_TipoNF In (104,105)")
    _sql.AppendLine("      And NotaSaida.Cd_Caixa = @CdCaixa")
    ' Append(3) writes the integer as the text 3, and the following AppendLine("") ends the line,
    ' giving "... <> 3" followed by a line break.
    _sql.Append("      And NotaSaida.No_AndamentoVenda <> ").Append(3)
    _sql.AppendLine("")
    Return _sql.ToString
  End Function

End Class
