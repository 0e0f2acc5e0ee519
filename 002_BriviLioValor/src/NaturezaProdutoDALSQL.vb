' Builds, as plain T-SQL text, the statements the data layer runs against the NaturezaProduto
' table, and executes none of them itself. Each Shared function fills a new StringBuilder with
' fixed lines and, for the reads, optional WHERE filters, then returns the text for the caller to
' bind and run. Reads and key lookups bind @CdNatureza, while insert, update, delete and the
' per-row PAF statements bind @Cd_Natureza. New keys come from a separate batch that reads and
' advances a counter row in SequenciadorGeral. The PAF statements work in pairs: two updates store
' a per-row hash in No_CheckSumPAF and a row count in CheckSumTabela, and two selects recompute
' those values and return the difference from what was stored.
Imports System.Text
Imports System.Data.SqlClient

''' <summary>
''' The class holds no fields or instance state, and every member is a Friend Shared function that
''' returns a freshly built string, so no call depends on an earlier one having run and no value is
''' shared between calls.
''' </summary>
Friend Class NaturezaProdutoDALSQL

#Region "TrataSequenciador"

  ''' <summary>
  ''' Returns, in one batch and one transaction, a read of the next Cd_Natureza and an increment
  ''' of its counter. The caller must execute the whole batch so the counter advances.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String
    ' The batch holds four statements: BEGIN TRAN, the SELECT, the UPDATE and COMMIT TRAN.
    ' AppendLine ends each piece with a newline, which keeps keywords from separate pieces from
    ' running together when the whole string is sent as one command.
    Dim sSQL As New StringBuilder
    ' The result is the sequence number and Parametro.No_BD joined as text, then converted to
    ' integer. For example, No_Sequencial 15 and No_BD 3 give '15' + '3' = '153', so the code is
    ' 153. The conversion fails once the joined digits exceed 2147483647.
    sSQL.AppendLine("BEGIN TRAN")
    sSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    ' Parametro has no join condition, so the statement returns one row for each row in Parametro.
    sSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
    ' Only the SequenciadorGeral row for this attribute is read. The UPDLOCK and HOLDLOCK hints on
    ' the line above keep that row locked until COMMIT TRAN, so a second batch running at the same
    ' moment waits at its SELECT instead of reading the same counter value. If no row carries this
    ' attribute, the SELECT returns nothing and the UPDATE changes nothing.
    sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Natureza'")
    ' The SELECT runs before this UPDATE in the same batch, so the caller receives the number from
    ' before the increment. The next call then reads the incremented value. Keep the SELECT first,
    ' or every caller gets a number one higher than the one it consumed.
    sSQL.AppendLine("UPDATE SequenciadorGeral ")
    ' The counter grows by one per call, but the code grows by more because the No_BD digits
    ' follow it. With No_BD 3, counter 15 gives 153 and the next call, with counter 16, gives 163.
    ' With a two-digit No_BD such as 12, the codes go 1512, then 1612.
    sSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    ' This filter must stay identical to the SELECT's filter; otherwise the number handed out and
    ' the counter advanced would belong to different rows of SequenciadorGeral.
    sSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Natureza'")
    ' Committing ends the transaction opened by BEGIN TRAN and releases the locks the SELECT took,
    ' which is when a waiting caller can go on and read the advanced counter.
    sSQL.AppendLine("COMMIT TRAN")
    ' The batch uses no parameters. The caller runs it as is and finds the number in the
    ' No_Sequencial column of the SELECT's result.
    Return sSQL.ToString
  End Function

#End Region

#Region "Padrao"

  ''' <summary>
  ''' Builds the search query. Each filter is added only when it carries a value. With CdNatureza 0
  ''' and an empty NmNatureza, no WHERE is emitted and every row of the table is returned.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdNatureza As Integer = 0, Optional ByVal NmNatureza As String = "") As String
    ' The column list is written one column per line, each qualified with the table name.
    ' _obterSQLSelect repeats this exact list in this exact order, so a column added or moved here
    ' must be changed there too to keep both result shapes identical.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("SELECT ")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaInterestadual,")
    ' Cd_Natureza sits in the middle of the list, after 47 CFOP columns, so here it is at
    ' zero-based index 47. In _existeSQLSelect it comes first instead.
    sSQL.AppendLine("       NaturezaProduto.Cd_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    sSQL.AppendLine("       NaturezaProduto.Ic_Sincronizado,")
    sSQL.AppendLine("       NaturezaProduto.Nm_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.No_SitTributaria,")
    'CTe
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaInterestadual,")
    ' BINARY_CHECKSUM(*) is computed over every column of the table row, not only the columns
    ' listed above. A change to any column, listed or not, can therefore alter No_CheckSum.
    sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ' No table alias is used, so every column reference in the filters below also spells out
    ' NaturezaProduto.
    sSQL.AppendLine("FROM   NaturezaProduto")
    'WHERE
    Dim bFezWHERENaturezaProduto As Boolean
    ' Cd_Natureza 0 means "no filter", so a record whose key is 0 cannot be selected by key here.
    If CdNatureza <> 0 Then
      If Not bFezWHERENaturezaProduto Then
        sSQL.AppendLine("WHERE    ")
        bFezWHERENaturezaProduto = True
      Else
        sSQL.AppendLine("         And ")
      End If
      ' Example: CdNatureza 7 and an empty name give the column list, FROM NaturezaProduto, a
      ' WHERE line and this condition, and the caller must bind @CdNatureza to 7. With CdNatureza
      ' 0 the text contains no parameter at all.
      sSQL.AppendLine("NaturezaProduto.Cd_Natureza=@CdNatureza")
    End If
    ' Passing Nothing instead of an empty string raises NullReferenceException on Trim. A string
    ' of only spaces counts as empty and adds no filter.
    If NmNatureza.Trim <> "" Then
      ' When both filters apply, the key condition has already set the flag, so this branch writes
      ' And. CdNatureza 7 with NmNatureza 'A%' yields WHERE on the key, then And, then the Like
      ' condition on the upper-cased name.
      If Not bFezWHERENaturezaProduto Then
        sSQL.AppendLine("WHERE    ")
        bFezWHERENaturezaProduto = True
      Else
        sSQL.AppendLine("         And ")
      End If
      ' Only the column is upper-cased. The pattern, including any % or _ wildcards, is taken from
      ' @NmNatureza as given. Without wildcards, Like behaves as an equality test.
      sSQL.AppendLine("Upper(NaturezaProduto.Nm_Natureza) Like @NmNatureza")
    End If
    ' No ORDER BY is appended, so the order of the returned rows is left to the server.
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' Same column list and checksum as _consultarSQLSelect, filtered only by key. CdNatureza 0 adds
  ''' no WHERE and returns the whole table. The argument is only read, although it is declared
  ''' ByRef.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdNatureza As Integer) As String
    ' The column list from here to the checksum matches _consultarSQLSelect line for line. Both
    ' methods therefore return the same columns at the same positions, and the checksum comes last
    ' in both.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("SELECT ")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    sSQL.AppendLine("       NaturezaProduto.Ic_Sincronizado,")
    sSQL.AppendLine("       NaturezaProduto.Nm_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.No_SitTributaria,")
    'CTe
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaInterestadual,")
    ' As in _consultarSQLSelect, the checksum covers every column of the row, not just the
    ' selected ones.
    sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    ' No name filter and no ORDER BY are added. The key condition below is the only way this query
    ' narrows the rows.
    sSQL.AppendLine("FROM   NaturezaProduto")
    'WHERE
    Dim bFezWHERENaturezaProduto As Boolean
    If CdNatureza <> 0 Then
      If Not bFezWHERENaturezaProduto Then
        sSQL.AppendLine("WHERE    ")
        bFezWHERENaturezaProduto = True
      Else
        sSQL.AppendLine("         And ")
      End If
      ' Binds as @CdNatureza. Example: CdNatureza 42 needs a parameter @CdNatureza set to 42 and
      ' returns the row with that key, or no row when the key is absent.
      sSQL.AppendLine("NaturezaProduto.Cd_Natureza=@CdNatureza")
    End If
    Return sSQL.ToString
  End Function

#End Region

#Region "PrepararPersistencia"

  ''' <summary>
  ''' Returns the same columns as _obterSQLSelect, but with Cd_Natureza first and without the
  ''' checksum column. Code that reads the columns by position must follow this order, not the order
  ''' used by the other selects. CdNatureza 0 adds no WHERE.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdNatureza As Integer) As String
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("SELECT ")
    ' Cd_Natureza is listed first, so it is column 0 of this result. In the two selects above it
    ' sits at index 47.
    sSQL.AppendLine("       NaturezaProduto.Cd_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraConsumoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPCompRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPDevolucaoRemessaGarantiaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsertoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaConsignacaoIntestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRemessaDeBemPorComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTransferenciaEntreFiliaisInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPTrocaProdutoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaAntecipadaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPVendaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPCompraInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPDevolucaoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPNotaCupomInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPRemessaConsertoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPSimplesRemessaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CompCFOPVendaInterestadual,")
    ' After the key and the CFOP columns, Ic_DestacarIcmsST, Ic_Sincronizado, Nm_Natureza and
    ' No_SitTributaria keep the same relative order as in the other selects.
    sSQL.AppendLine("       NaturezaProduto.Ic_DestacarIcmsST,")
    sSQL.AppendLine("       NaturezaProduto.Ic_Sincronizado,")
    sSQL.AppendLine("       NaturezaProduto.Nm_Natureza,")
    sSQL.AppendLine("       NaturezaProduto.No_SitTributaria,")
    'CTe
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComodatoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaEstadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPRetornoDeMercadoriaInterestadual,")
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaEstadual,")
    ' This is the final column of the list, so it carries no trailing comma. Adding a column after
    ' it means adding a comma here first, or the statement no longer parses.
    sSQL.AppendLine("       NaturezaProduto.Cd_CFOPSubstituicaoEmGarantiaInterestadual")
    sSQL.AppendLine("FROM   NaturezaProduto")
    'WHERE
    Dim bFezWHERENaturezaProduto As Boolean
    ' With a non-zero key the result holds only rows carrying that key. An empty result means no
    ' such row existed when the query ran.
    If CdNatureza <> 0 Then
      If Not bFezWHERENaturezaProduto Then
        sSQL.AppendLine("WHERE    ")
        bFezWHERENaturezaProduto = True
      Else
        sSQL.AppendLine("         And ")
      End If
      sSQL.AppendLine("NaturezaProduto.Cd_Natureza=@CdNatureza")
    End If
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' Returns only the row checksum. It is the same BINARY_CHECKSUM(*) expression used in the full
  ''' selects, so its value can be compared with the No_CheckSum read earlier for the same row. With
  ''' CdNatureza 0 there is no WHERE, and one checksum comes back per row.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNatureza As Integer) As String
    ' Selecting only the checksum keeps the result to one integer per matching row. A caller can
    ' then recheck a row without reading all of its columns again.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("SELECT ")
    ' BINARY_CHECKSUM can give the same value for different data. Equal values mean the row most
    ' likely did not change, but they are not proof of it.
    sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sSQL.AppendLine("FROM   NaturezaProduto")
    'WHERE
    Dim bFezWHERENaturezaProduto As Boolean
    If CdNatureza <> 0 Then
      If Not bFezWHERENaturezaProduto Then
        sSQL.AppendLine("WHERE    ")
        bFezWHERENaturezaProduto = True
      Else
        sSQL.AppendLine("         And ")
      End If
      ' A key that is no longer present, for example one removed by another session, gives an
      ' empty result instead of a checksum.
      sSQL.AppendLine("NaturezaProduto.Cd_Natureza=@CdNatureza")
    End If
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' The column list and the VALUES list are matched by position. Any column added to one list must
  ''' be added to the other at the same position. Cd_Natureza is supplied as a parameter, so the
  ''' caller provides the key. An existing key makes the insert fail only if the table enforces
  ''' uniqueness on it.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    ' The statement names 65 columns and 65 parameters. Each parameter is the column name with an
    ' @ prefix, and the caller must declare every one of them, including @Cd_Natureza with its
    ' underscore, or SQL Server rejects the batch for an undeclared variable.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("INSERT INTO NaturezaProduto")
    sSQL.AppendLine("           (Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
    sSQL.AppendLine("           ,Cd_CFOPCompraConsumoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPCompraConsumoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPCompraEstadual")
    sSQL.AppendLine("           ,Cd_CFOPCompraInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPCompRemessaConsertoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoConsignacaoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoConsignacaoIntestadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoRemessaGarantiaEstadual")
    sSQL.AppendLine("           ,Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
    sSQL.AppendLine("           ,Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPNotaCupomEstadual")
    sSQL.AppendLine("           ,Cd_CFOPNotaCupomInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaConsertoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaConsertoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaConsignacaoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaConsignacaoIntestadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaDeBemPorComodatoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRemessaDeBemPorComodatoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPSimplesRemessaEstadual")
    sSQL.AppendLine("           ,Cd_CFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPTransferenciaEntreFiliaisEstadual")
    sSQL.AppendLine("           ,Cd_CFOPTransferenciaEntreFiliaisInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPTrocaProdutoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPTrocaProdutoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPVendaAntecipadaEstadual")
    sSQL.AppendLine("           ,Cd_CFOPVendaAntecipadaInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPVendaEstadual")
    sSQL.AppendLine("           ,Cd_CFOPVendaInterestadual")
    sSQL.AppendLine("           ,Cd_CompCFOPCompraEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPCompraInterestadual")
    sSQL.AppendLine("           ,Cd_CompCFOPDevolucaoEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPDevolucaoInterestadual")
    sSQL.AppendLine("           ,Cd_CompCFOPNotaCupomEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPNotaCupomInterestadual")
    sSQL.AppendLine("           ,Cd_CompCFOPRemessaConsertoEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPSimplesRemessaEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("           ,Cd_CompCFOPVendaEstadual")
    sSQL.AppendLine("           ,Cd_CompCFOPVendaInterestadual")
    ' Cd_Natureza is the 48th column in this list, and @Cd_Natureza is the 48th value below. The
    ' two positions must stay paired.
    sSQL.AppendLine("           ,Cd_Natureza")
    sSQL.AppendLine("           ,Ic_DestacarIcmsST")
    sSQL.AppendLine("           ,Ic_Sincronizado")
    sSQL.AppendLine("           ,Nm_Natureza")
    sSQL.AppendLine("           ,No_SitTributaria")
    'CTe
    sSQL.AppendLine("           ,Cd_CFOPComodatoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPComodatoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
    sSQL.AppendLine("           ,Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("           ,Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPRetornoDeMercadoriaEstadual")
    sSQL.AppendLine("           ,Cd_CFOPRetornoDeMercadoriaInterestadual")
    sSQL.AppendLine("           ,Cd_CFOPSubstituicaoEmGarantiaEstadual")
    ' No_CheckSumPAF is not among the inserted columns. A new row therefore holds that column's
    ' default, or NULL, until the row PAF update runs for it.
    sSQL.AppendLine("           ,Cd_CFOPSubstituicaoEmGarantiaInterestadual)")
    'Values
    sSQL.AppendLine("VALUES")
    sSQL.AppendLine("           (@Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
    sSQL.AppendLine("           ,@Cd_CFOPCompraConsumoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompraConsumoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompraEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompraInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPCompRemessaConsertoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoConsignacaoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoConsignacaoIntestadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoRemessaGarantiaEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPNotaCupomEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPNotaCupomInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaConsertoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaConsertoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaConsignacaoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaConsignacaoIntestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaDeBemPorComodatoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRemessaDeBemPorComodatoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPSimplesRemessaEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPTransferenciaEntreFiliaisEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPTransferenciaEntreFiliaisInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPTrocaProdutoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPTrocaProdutoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPVendaAntecipadaEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPVendaAntecipadaInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPVendaEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPVendaInterestadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPCompraEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPCompraInterestadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPDevolucaoEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPDevolucaoInterestadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPNotaCupomEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPNotaCupomInterestadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPRemessaConsertoEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPSimplesRemessaEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPVendaEstadual")
    sSQL.AppendLine("           ,@Cd_CompCFOPVendaInterestadual")
    sSQL.AppendLine("           ,@Cd_Natureza")
    sSQL.AppendLine("           ,@Ic_DestacarIcmsST")
    sSQL.AppendLine("           ,@Ic_Sincronizado")
    sSQL.AppendLine("           ,@Nm_Natureza")
    sSQL.AppendLine("           ,@No_SitTributaria")
    'CTe
    sSQL.AppendLine("           ,@Cd_CFOPComodatoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPComodatoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPRetornoDeMercadoriaEstadual")
    sSQL.AppendLine("           ,@Cd_CFOPRetornoDeMercadoriaInterestadual")
    sSQL.AppendLine("           ,@Cd_CFOPSubstituicaoEmGarantiaEstadual")
    ' The closing parenthesis ends the VALUES list. The batch contains only this statement, so
    ' neither PAF value is refreshed by running it.
    sSQL.AppendLine("           ,@Cd_CFOPSubstituicaoEmGarantiaInterestadual)")
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' Only the columns named in SET are written. Any other column keeps its stored value.
  ''' Cd_Natureza appears only in the WHERE, so this statement cannot change a record's key.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    ' The statement sets 64 columns, which are all the inserted columns except Cd_Natureza. Each
    ' one takes the parameter with the same name and an @ prefix.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("Update NaturezaProduto")
    ' Neither No_CheckSumPAF nor the CheckSumTabela count is written here. The stored PAF hash of
    ' the row therefore no longer matches once any hashed column receives a new value.
    sSQL.AppendLine("SET    Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = @Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoEstadual = @Cd_CFOPCompraConsumoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoInterestadual = @Cd_CFOPCompraConsumoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual = @Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual = @Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraEstadual = @Cd_CFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraInterestadual = @Cd_CFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompRemessaConsertoInterestadual = @Cd_CFOPCompRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoConsignacaoEstadual = @Cd_CFOPDevolucaoConsignacaoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoConsignacaoIntestadual = @Cd_CFOPDevolucaoConsignacaoIntestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoEstadual = @Cd_CFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoInterestadual = @Cd_CFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaEstadual = @Cd_CFOPDevolucaoRemessaGarantiaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaInterestadual = @Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual = @Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual = @Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomEstadual = @Cd_CFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomInterestadual = @Cd_CFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual = @Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = @Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoEstadual = @Cd_CFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoInterestadual = @Cd_CFOPRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsignacaoEstadual = @Cd_CFOPRemessaConsignacaoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsignacaoIntestadual = @Cd_CFOPRemessaConsignacaoIntestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoEstadual = @Cd_CFOPRemessaDeBemPorComodatoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoInterestadual = @Cd_CFOPRemessaDeBemPorComodatoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaEstadual = @Cd_CFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaInterestadual = @Cd_CFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisEstadual = @Cd_CFOPTransferenciaEntreFiliaisEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisInterestadual = @Cd_CFOPTransferenciaEntreFiliaisInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoEstadual = @Cd_CFOPTrocaProdutoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoInterestadual = @Cd_CFOPTrocaProdutoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaEstadual = @Cd_CFOPVendaAntecipadaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaInterestadual = @Cd_CFOPVendaAntecipadaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaEstadual = @Cd_CFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaInterestadual = @Cd_CFOPVendaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraEstadual = @Cd_CompCFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraInterestadual = @Cd_CompCFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoEstadual = @Cd_CompCFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoInterestadual = @Cd_CompCFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomEstadual = @Cd_CompCFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomInterestadual = @Cd_CompCFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPRemessaConsertoEstadual = @Cd_CompCFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaEstadual = @Cd_CompCFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaInterestadual = @Cd_CompCFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaEstadual = @Cd_CompCFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaInterestadual = @Cd_CompCFOPVendaInterestadual")
    sSQL.AppendLine("      ,Ic_DestacarIcmsST = @Ic_DestacarIcmsST")
    sSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    sSQL.AppendLine("      ,Nm_Natureza = @Nm_Natureza")
    sSQL.AppendLine("      ,No_SitTributaria = @No_SitTributaria")
    'CTe
    sSQL.AppendLine("      ,Cd_CFOPComodatoEstadual =@Cd_CFOPComodatoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPComodatoInterestadual =@Cd_CFOPComodatoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPOutrasSaidasNaoEspecificadasEstadual =@Cd_CFOPOutrasSaidasNaoEspecificadasEstadual")
    sSQL.AppendLine("      ,Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual =@Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual =@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual =@Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual =@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual =@Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRetornoDeMercadoriaEstadual =@Cd_CFOPRetornoDeMercadoriaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRetornoDeMercadoriaInterestadual =@Cd_CFOPRetornoDeMercadoriaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPSubstituicaoEmGarantiaEstadual =@Cd_CFOPSubstituicaoEmGarantiaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPSubstituicaoEmGarantiaInterestadual =@Cd_CFOPSubstituicaoEmGarantiaInterestadual")
    ' Matches by key, so at most the rows with that Cd_Natureza are changed. When the key does not
    ' exist, no row is affected and no error is raised.
    sSQL.AppendLine("WHERE  Cd_Natureza = @Cd_Natureza")
    ' The update uses the same parameter names as the insert, so one set of @-prefixed values
    ' built for a record fits either statement.
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' Deletes by key. When the key does not exist, no row is affected and no error is raised. The
  ''' table row count used by _selectUpDateCheckSumDeTabelaPAFSQL drops by one for each deleted row.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    ' Removes every row whose Cd_Natureza equals @Cd_Natureza and touches no other table. The
    ' count stored in CheckSumTabela stays at its old value until
    ' _selectUpDateCheckSumDeTabelaPAFSQL runs.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("DELETE ")
    sSQL.AppendLine("FROM   NaturezaProduto")
    ' Binds @Cd_Natureza, the same name as the insert and update use, not the @CdNatureza of the
    ' selects.
    sSQL.AppendLine("WHERE  Cd_Natureza = @Cd_Natureza")
    Return sSQL.ToString
  End Function

#End Region

#Region "PAF"

#Region "IN"
  ''' <summary>
  ''' The value stored in No_CheckSumPAF covers only the columns listed here, in this order,
  ''' together with the leading literal. _selectValidarCheckSumDeRegistroPAFSQL must list exactly
  ''' the same columns in the same order, or every row will report a difference. Run this after each
  ''' insert or update of the row, since changes to any listed column, including Nm_Natureza, alter
  ''' the result.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    ' The hash is computed inside the database from the values already stored, so it reflects what
    ' the columns actually hold after any conversion of the bound parameters.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("Update NaturezaProduto")
    ' The literal is the first argument here and in the validating select. Changing it in only one
    ' of them makes every row report a difference. Columns left out of this list, namely
    ' Cd_Natureza, both CompraDeBemParaAtivoImobilizado columns, both DevolucaoConsignacao columns
    ' and both RemessaConsignacao columns, do not affect the hash.
    sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaInterestadual")
    sSQL.AppendLine("      ,Ic_DestacarIcmsST")
    sSQL.AppendLine("      ,Ic_Sincronizado")
    sSQL.AppendLine("      ,Nm_Natureza")
    sSQL.AppendLine("      ,No_SitTributaria")
    'CTe
    sSQL.AppendLine("      ,Cd_CFOPComodatoEstadual")
    ' The list stops after the Comodato pair. The other ten columns that the selects list after
    ' the CTe marker are not hashed.
    sSQL.AppendLine("      ,Cd_CFOPComodatoInterestadual)")
    ' The WHERE limits the new checksum to the one row being saved. The other rows keep their
    ' stored values.
    sSQL.AppendLine("WHERE  Cd_Natureza = @Cd_Natureza")
    ' Only @Cd_Natureza is bound. Every hashed value is read from the row itself, not passed in.
    Return sSQL.ToString
  End Function

  ''' <summary>
  ''' The table-level value is just the row count of NaturezaProduto, not a hash. It must be
  ''' refreshed after every insert or delete, or _selectValidarCheckSumDeTabelaPAFSQL will report a
  ''' difference. If CheckSumTabela has no row with Nm_Tabela 'NaturezaProduto', this statement
  ''' updates nothing.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    ' Example: with 12 rows in NaturezaProduto, the CheckSumTabela row named 'NaturezaProduto'
    ' gets No_CheckSum 12 whatever those rows contain. Editing a row without inserting or deleting
    ' leaves this value unchanged.
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("UPDATE CheckSumTabela")
    ' Count(*) never returns NULL, so IsNull leaves the result unchanged.
    sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NaturezaProduto)")
    ' The WHERE matches the table name as a literal. Renaming the table requires changing this
    ' literal and the one in _selectValidarCheckSumDeTabelaPAFSQL together.
    sSQL.AppendLine("WHERE  Nm_Tabela = 'NaturezaProduto'")
    ' The statement takes no parameters and always writes the full current count, so running it
    ' twice in a row gives the same result.
    Return sSQL.ToString
  End Function
#End Region

#Region "OUT"

  ''' <summary>
  ''' The result is the current row count minus the stored count. For example, 12 rows against a
  ''' stored 11 gives Qt_DiferencaCheckSum 1. A result of 0 means the counts agree. When
  ''' CheckSumTabela has no row for 'NaturezaProduto', the subquery yields NULL, so the difference
  ''' is NULL rather than a number.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim sSQL As New StringBuilder
    ' Example of the other sign: 10 rows against a stored 11 gives -1, which is what a delete
    ' without a count refresh leaves behind. If CheckSumTabela held more than one row named
    ' 'NaturezaProduto', the subquery would return several values and SQL Server would raise an
    ' error instead of giving a result.
    sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    sSQL.AppendLine("                             FROM   CheckSumTabela")
    ' This literal must stay equal to the one in _selectUpDateCheckSumDeTabelaPAFSQL, so both
    ' statements read and write the same CheckSumTabela row.
    sSQL.AppendLine("                            WHERE  Nm_Tabela = 'NaturezaProduto') As Qt_DiferencaCheckSum")
    ' An aggregate with no GROUP BY returns exactly one row, even when NaturezaProduto is empty.
    ' In that case the count part is 0 and the result is minus the stored value.
    sSQL.AppendLine("FROM NaturezaProduto")
    Return sSQL.ToString
  End Function

  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim sSQL As New StringBuilder
    ' No_ChecksumPAF is spelled here with a lower-case s, unlike the update. The two names refer
    ' to the same column only where the collation is case-insensitive. Both operands are int, so a
    ' large positive stored value minus a large negative fresh one, such as 2000000000 minus
    ' -2000000000, raises an arithmetic overflow error instead of returning a number.
    sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraConsumoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPCompRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPDevolucaoRemessaGarantiaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaConsertoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPRemessaDeBemPorComodatoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTransferenciaEntreFiliaisInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPTrocaProdutoInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaAntecipadaInterestadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CFOPVendaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPCompraInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPDevolucaoInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPNotaCupomInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPRemessaConsertoEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPSimplesRemessaInterestadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaEstadual")
    sSQL.AppendLine("      ,Cd_CompCFOPVendaInterestadual")
    sSQL.AppendLine("      ,Ic_DestacarIcmsST")
    sSQL.AppendLine("      ,Ic_Sincronizado")
    sSQL.AppendLine("      ,Nm_Natureza")
    sSQL.AppendLine("      ,No_SitTributaria")
    'CTe
    sSQL.AppendLine("      ,Cd_CFOPComodatoEstadual")
    sSQL.AppendLine("      ,Cd_CFOPComodatoInterestadual)")
    sSQL.AppendLine("FROM   NaturezaProduto")
    ' The key is bound as @Cd_Natureza, as in the row PAF update, so the same parameter serves
    ' both halves of the pair.
    sSQL.AppendLine("WHERE  Cd_Natureza = @Cd_Natureza")
    Return sSQL.ToString
  End Function

#End Region

#End Region

#Region "ADO"

#Region "DataReader"
  ''' <summary>
  ''' Reads one column for one key through a data reader. The result has at most one value per row
  ''' carrying the key and no checksum column.
  ''' </summary>
  Friend Shared Function _obterNoSitTributariaSQL() As String
    Dim sSQL As New StringBuilder
    sSQL.AppendLine("SELECT")
    ' IsNull turns a stored NULL into an empty string, so a reader gets '' instead of DBNull. A
    ' key with no row still returns no row at all, which lets the caller tell a missing record
    ' from an empty value.
    sSQL.AppendLine("       IsNull(No_SitTributaria,'') As No_SitTributaria")
    sSQL.AppendLine("FROM   NaturezaProduto")
    ' Uses @CdNatureza, as the selects do, not @Cd_Natureza, as the write statements do.
    sSQL.AppendLine("WHERE  Cd_Natureza = @CdNatureza")
    ' The caller must bind @CdNatureza. A call that supplies only @Cd_Natureza, as the write
    ' statements use, leaves @CdNatureza undeclared and the query fails.
    Return sSQL.ToString
  End Function
#End Region

#End Region

End Class
