' Assembles SQL Server query texts that read one company's incoming and outgoing invoices, fiscal
' coupons and their reduction summaries, transport documents and stock. The methods execute
' nothing: the caller runs each text and binds the named parameters it uses, which always include
' @CdPessoaUsuaria plus an entry number, a date, a date range or coupon-printer keys. The
' per-reduction coupon queries take parameters named like the columns _registroSintegra60CFSQL
' returns, so one of its rows supplies one call of each. Several texts are batches that create,
' fill, read and drop session temp tables, and each must run as one command. Only the record-53
' received, record-54 received and record-75 builders change their text by condition.
Imports System.Text

''' <summary>
''' Holds only Shared functions, so callers use it without creating an instance, and being Friend it
''' is reachable only inside its own assembly. No function keeps state between calls: each starts
''' from a new StringBuilder.
''' </summary>
Friend Class SintegraDALSQL

    Friend Shared Function _ObterValorProdutosSTSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   *")
        QueryBuilder.AppendLine("FROM     ItemNotaEntrada")
        QueryBuilder.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        QueryBuilder.AppendLine("         And No_Entrada = @NoEntrada")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra50NFEmitidoSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        ' NotaSaida.* brings every note column under its own name, and the aliased columns repeat
        ' some of them without underscores, so a reader can use either name.
        QueryBuilder.AppendLine("SELECT    NotaSaida.*")
        QueryBuilder.AppendLine("         ,NotaSaida.Dt_Emissao                         as DtEmissao")
        QueryBuilder.AppendLine("         ,NotaSaida.No_Nota                            as NoNota")
        QueryBuilder.AppendLine("         ,NotaSaida.Ic_Cancelada                       as IcCancelada")
        QueryBuilder.AppendLine("         ,NotaSaida.No_StatusNFe                       as NoStatusNFe")
        QueryBuilder.AppendLine("         ,Pessoa.No_TipoPessoa                         as NoTipoPessoa")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_CgcCpf                             as CdCgcCpf")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_IEstRg                             as CdIEstRg")
        QueryBuilder.AppendLine("         ,UF.Ds_SiglaUF                                as DsSiglaUF")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF                           as DsModeloNF")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie                           as CdSubSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_Serie                              as DsSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie                           as CdSubSerie")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Cd_Cfop                  as CdCfop")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Tx_Icms                  as TxIcms")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Vl_Contabil              as VlContabil")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Vl_BaseCalculoICMS       as VlBaseCalculoICMS")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Vl_Icms                  as VlIcms")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Vl_IsentasOuNaoTributada as VlIsentasOuNaoTributada")
        QueryBuilder.AppendLine("         ,RegistroDeSaidaICMS.Vl_Outras                as VlOutras")
        QueryBuilder.AppendLine("FROM     NotaSaida")
        ' Inner joins: a note whose person has no Pessoa row, or whose person has no matching city
        ' or state, is left out rather than listed with blank fields.
        QueryBuilder.AppendLine("         INNER JOIN Pessoa On NotaSaida.Cd_Pessoa = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN Cidade On Pessoa.Cd_Cidade = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         INNER JOIN UF On Cidade.Cd_UF = UF.Cd_UF")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaSaida.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaSaida.Cd_TipoNF = TipoNF.Cd_TipoNF")
        ' A note matched by several register rows appears once for each, every row carrying that
        ' register row's values; a note with no register row is left out.
        QueryBuilder.AppendLine("        INNER JOIN RegistroDeSaidaICMS On RegistroDeSaidaICMS.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                   And RegistroDeSaidaICMS.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("                   And RegistroDeSaidaICMS.No_DocumentoFiscalInicial = NotaSaida.No_Nota")
        QueryBuilder.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Both sides are cut to a date, so any time of day in Dt_Emissao or in the bound value is
        ' ignored; a note issued in the evening still matches its day.
        QueryBuilder.AppendLine("         And Convert(Date, NotaSaida.Dt_Emissao) = Convert(Date, @DtReferencia) ")
        ' Only invoice types with one of the two listed model codes are read; the '2' and '65'
        ' models are read by _registroSintegra61NSQL.
        QueryBuilder.AppendLine("         And TipoNF.Ds_ModeloNF IN ('1','55')")
        ' IsNull turns a NULL status into 0, so notes that have no NFe status are kept; only the
        ' listed status values are removed.
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) NOT IN (3, 5)")
        ' Sorting by note number keeps all register rows of one note next to each other for the
        ' caller.
        QueryBuilder.AppendLine("ORDER BY No_Nota")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra50NFRecebidaSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT    Pessoa.No_TipoPessoa          as NoTipoPessoa")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_CgcCpf              as CdCgcCpf")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_IEstRg              as CdIEstRg")
        QueryBuilder.AppendLine("         ,NotaEntrada.Dt_Entrega        as DtEntrega")
        QueryBuilder.AppendLine("         ,UF.Ds_SiglaUF                 as DsSiglaUF")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF            as DsModeloNF")
        QueryBuilder.AppendLine("         ,NotaEntrada.Ds_Serie          as DsSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie            as CdSubSerie")
        QueryBuilder.AppendLine("         ,NotaEntrada.No_Nota           as NoNota")
        QueryBuilder.AppendLine("         ,RegistroDeEntradaICMS.Cd_Cfop as CdCfop")
        ' Each register value is rounded to two places before summing, so totals are built from
        ' rounded row values. Example: two rows of 0.004 each round to 0.00 and sum to 0.00,
        ' whereas summing first would give 0.008, rounded 0.01.
        QueryBuilder.AppendLine("         ,Sum(Round(RegistroDeEntradaICMS.Vl_Contabil,2))              as VlTotal")
        QueryBuilder.AppendLine("         ,Sum(Round(RegistroDeEntradaICMS.Vl_BaseCalculoICMS,2))       as VlBaseCalculoIcms")
        QueryBuilder.AppendLine("         ,Sum(Round(RegistroDeEntradaICMS.Vl_Icms,2))                  as VlIcms")
        QueryBuilder.AppendLine("         ,Sum(Round(RegistroDeEntradaICMS.Vl_IsentasOuNaoTributada,2)) as VlIsenta")
        QueryBuilder.AppendLine("         ,Sum(Round(RegistroDeEntradaICMS.Vl_Outras,2))                as VlOutras")
        QueryBuilder.AppendLine("         ,RegistroDeEntradaICMS.Tx_Icms As TxIcms")
        ' Every row gets the fixed situation 'N'; no column of the notes decides it.
        QueryBuilder.AppendLine("         ,'N' As NoSituacao")
        QueryBuilder.AppendLine("FROM     NotaEntrada")
        ' The supplier is joined by Cd_Fornecedor with an inner join, so a note whose supplier has
        ' no Pessoa row is dropped.
        QueryBuilder.AppendLine("         INNER JOIN Pessoa On NotaEntrada.Cd_Fornecedor = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaEntrada.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaEntrada.Cd_TipoNF = TipoNF.Cd_TipoNF")
        QueryBuilder.AppendLine("         INNER JOIN RegistroDeEntradaICMS ON RegistroDeEntradaICMS.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And RegistroDeEntradaICMS.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        ' The register row must match the note on company, invoice type, booking date against
        ' delivery date, supplier and document number; a note without a register row meeting all
        ' five is dropped.
        QueryBuilder.AppendLine("                    And RegistroDeEntradaICMS.Dt_Escrituracao = NotaEntrada.Dt_Entrega")
        QueryBuilder.AppendLine("                    And RegistroDeEntradaICMS.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        QueryBuilder.AppendLine("                    And RegistroDeEntradaICMS.No_DocumentoFiscal = NotaEntrada.No_Nota")
        ' Left joins keep suppliers without a city or state; DsSiglaUF then comes back NULL, and
        ' since NULL is a valid grouping value such notes still form their own groups.
        QueryBuilder.AppendLine("         LEFT JOIN Cidade On Pessoa.Cd_Cidade = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         LEFT JOIN UF On Cidade.Cd_UF = UF.Cd_UF")
        QueryBuilder.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Plain equality without Convert, so the stored delivery value must equal the bound value
        ' exactly, time part included.
        QueryBuilder.AppendLine("         And NotaEntrada.Dt_Entrega = @DtReferencia ")
        ' Seven model codes are accepted here, more than the two of the issued-note queries.
        QueryBuilder.AppendLine(" And TipoNF.Ds_ModeloNF In ('1','1B','4','6','21','22','55')")
        ' Every selected column that is not summed must be listed here; adding such a column to
        ' the select list needs the same column added to this list or SQL Server rejects the
        ' query. Rows of one note with different CFOPs or rates stay in separate groups.
        QueryBuilder.AppendLine("GROUP BY Pessoa.No_TipoPessoa,")
        QueryBuilder.AppendLine("         Pessoa.Cd_CgcCpf,")
        QueryBuilder.AppendLine("         Pessoa.Cd_IEstRg,")
        QueryBuilder.AppendLine("         NotaEntrada.Dt_Entrega,")
        QueryBuilder.AppendLine("         UF.Ds_SiglaUF,")
        QueryBuilder.AppendLine("         TipoNF.Ds_ModeloNF,")
        QueryBuilder.AppendLine("         NotaEntrada.Ds_Serie,")
        QueryBuilder.AppendLine("         TipoNF.Cd_SubSerie,")
        QueryBuilder.AppendLine("         NotaEntrada.No_Nota,")
        QueryBuilder.AppendLine("         RegistroDeEntradaICMS.Cd_Cfop,")
        QueryBuilder.AppendLine("         RegistroDeEntradaICMS.Tx_Icms")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra53NFRecebidaSQL(ByVal IcSomenteCombustivel As Boolean,
                                                           ByVal IcConsiderarDataEntregaNoFiltro As Boolean) As String
        Dim QueryBuilder As New StringBuilder

        IcConsiderarDataEntregaNoFiltro = True
        IcSomenteCombustivel = False

        QueryBuilder.AppendLine("")
        ' NotaEntrada.* returns every note column; the aliases after it repeat some note columns
        ' and add supplier, state and invoice-type fields.
        QueryBuilder.AppendLine("SELECT    NotaEntrada.* ")
        QueryBuilder.AppendLine("         ,Pessoa.No_TipoPessoa          as NoTipoPessoa ")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_CgcCpf              as CdCgcCpf ")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_IEstRg              as CdIEstRg ")
        QueryBuilder.AppendLine("         ,UF.Ds_SiglaUF                 as DsSiglaUF ")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF            as DsModeloNF ")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie            as CdSubSerie ")
        QueryBuilder.AppendLine("         ,NotaEntrada.Ds_Serie          as DsSerie ")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie            as CdSubSerie ")
        QueryBuilder.AppendLine("         ,NotaEntrada.No_Nota           as NoNota ")
        QueryBuilder.AppendLine("         ,NotaEntrada.Vl_BasCalIcmsST   as VlBasCalIcmsST")
        QueryBuilder.AppendLine("         ,NotaEntrada.Vl_BasCalIcms     as VlBaseCalculoIcms")
        QueryBuilder.AppendLine("         ,NotaEntrada.Vl_IcmsST         as VlIcmsST ")
        QueryBuilder.AppendLine("         ,NotaEntrada.Vl_Icms           as VlIcms ")
        QueryBuilder.AppendLine("         ,NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas ")
        ' Picks the smallest item CFOP of the entry among items whose product exists in Produto;
        ' an entry with no such item gets NULL. With items in CFOPs 1102 and 1403, CdCfop is 1102.
        QueryBuilder.AppendLine("         ,(SELECT   Min(Cd_CfopItem) ")
        QueryBuilder.AppendLine("          FROM     ItemNotaEntrada ")
        QueryBuilder.AppendLine("                   INNER JOIN Produto On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        QueryBuilder.AppendLine("                   And ItemNotaEntrada.Cd_ProdutoItem   = Produto.Cd_Produto ")
        QueryBuilder.AppendLine("          WHERE    ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As CdCfop")
        ' Sums the item ST base over every entry of the company with the same invoice type and
        ' note number, not only this entry, and gives 0 when there are none. Example: entries 7
        ' and 8 both recorded as note 123 of one type, with item ST bases 100 and 50, each get
        ' 150.
        QueryBuilder.AppendLine("         ,(SELECT   IsNull(SUM(B.Vl_BaseCalculoIcmsSt),0) as VlBasCalIcmsST")
        QueryBuilder.AppendLine("          FROM     NotaEntrada A")
        QueryBuilder.AppendLine("                   INNER JOIN ItemNotaEntrada B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                      And B.No_Entrada = A.No_Entrada")
        QueryBuilder.AppendLine("          WHERE    A.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                   And A.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        QueryBuilder.AppendLine("                   And A.No_Nota = NotaEntrada.No_Nota) As VlBaseCalculoIcmsStAnterior")
        ' Same matching as the column above, summing Vl_IcmsSTItem instead; both subqueries must
        ' keep the same match keys so the ST base and ST value describe the same set of items.
        QueryBuilder.AppendLine("         ,(SELECT   IsNull(SUM(B.Vl_IcmsSTItem),0) as VlIcmsST")
        QueryBuilder.AppendLine("          FROM     NotaEntrada A")
        QueryBuilder.AppendLine("                   INNER JOIN ItemNotaEntrada B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                   And B.No_Entrada = A.No_Entrada")
        QueryBuilder.AppendLine("          WHERE    A.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                   And A.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        QueryBuilder.AppendLine("                   And A.No_Nota = NotaEntrada.No_Nota) As VlIcmsStAnterior")
        QueryBuilder.AppendLine("FROM     NotaEntrada")
        ' Inner joins drop a note whose supplier lacks a Pessoa, city or state row, unlike the
        ' record-50 received query, which keeps such suppliers through left joins.
        QueryBuilder.AppendLine("         INNER JOIN Pessoa On NotaEntrada.Cd_Fornecedor = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN Cidade On Pessoa.Cd_Cidade = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         INNER JOIN UF On Cidade.Cd_UF = UF.Cd_UF")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaEntrada.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaEntrada.Cd_TipoNF = TipoNF.Cd_TipoNF")
        QueryBuilder.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And TipoNF.Ds_ModeloNF In ('1','1B','4','6','21','22','55')")
        ' Appends the day filter on delivery date when the flag is true and on emission date
        ' otherwise; both compare without Convert, so a time part has to match too.
        If IcConsiderarDataEntregaNoFiltro Then
            QueryBuilder.AppendLine("         And Dt_Entrega = @DtReferencia ")
        Else
            QueryBuilder.AppendLine("         And Dt_Emissao = @DtReferencia ")
        End If
        ' When the flag is set, keeps only entries with at least one item whose product has
        ' Fl_VendBomba other than 0; a single such item is enough for EXISTS to hold.
        If IcSomenteCombustivel Then
            QueryBuilder.AppendLine("         And Exists(SELECT Cd_CfopItem")
            QueryBuilder.AppendLine("            FROM ItemNotaEntrada")
            QueryBuilder.AppendLine("                 INNER JOIN Produto On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            QueryBuilder.AppendLine("                           And ItemNotaEntrada.Cd_ProdutoItem   = Produto.Cd_Produto")
            QueryBuilder.AppendLine("            WHERE ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            QueryBuilder.AppendLine("                  And Produto.Fl_VendBomba <> 0)")
        End If
        ' Ordered by invoice type, then note number, so notes of one type come together.
        QueryBuilder.AppendLine("ORDER BY NotaEntrada.Cd_TipoNF,")
        QueryBuilder.AppendLine("         NotaEntrada.No_Nota")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra53NfEmitidaSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT    Pessoa.Cd_CgcCpf          as CdCgcCpf")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_IEstRg          as CdIEstRg")
        QueryBuilder.AppendLine("         ,Pessoa.No_TipoPessoa      as NoTipoPessoa")
        QueryBuilder.AppendLine("         ,NotaSaida.Dt_Emissao      as DtEmissao")
        QueryBuilder.AppendLine("         ,UF.Ds_SiglaUF             as DsSiglaUF")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF        as DsModeloNF")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_Serie           as DsSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie        as CdSubSerie")
        QueryBuilder.AppendLine("         ,NotaSaida.No_Nota         as NoNota")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Cd_CfopItem as CdCfop")
        QueryBuilder.AppendLine("         ,NotaSaida.Ic_Cancelada    as IcCancelada")
        ' Sums run over the filtered items only, because WHERE is applied before grouping: items
        ' with no positive earlier ST base add nothing to either sum, so their ST value is not
        ' counted either.
        QueryBuilder.AppendLine("         ,Sum(ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior) As SomaDeVlBaseCalculoIcmsStAnterior")
        QueryBuilder.AppendLine("         ,Sum(ItemNotaSaida.Vl_IcmsStAnterior) As SomaDeVlIcmsStAnterior")
        QueryBuilder.AppendLine("FROM     NotaSaida")
        ' Items are matched on company, invoice type and note number; a note with no item is
        ' dropped by this inner join.
        QueryBuilder.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                     And NotaSaida.Cd_TipoNF    = ItemNotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("                     And NotaSaida.No_Nota      = ItemNotaSaida.No_Nota")
        ' The person joined is the note's recipient through Cd_Destinatario; a recipient without
        ' city or state rows drops the note.
        QueryBuilder.AppendLine("         INNER JOIN Pessoa        On NotaSaida.Cd_Destinatario        = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN Cidade        On Pessoa.Cd_Cidade           = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         INNER JOIN UF            On Cidade.Cd_UF               = UF.Cd_UF")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF        On NotaSaida.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                     And NotaSaida.Cd_TipoNF    = TipoNF.Cd_TipoNF")
        QueryBuilder.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) = Convert(Date, @DtReferencia) ")
        QueryBuilder.AppendLine(" And TipoNF.Ds_ModeloNF In ('1','55')")
        ' A note whose items all have a zero or NULL earlier ST base produces no row at all.
        QueryBuilder.AppendLine("         And ItemNotaSaida.Vl_BaseCalculoIcmsStAnterior > 0")
        ' Because Cd_CfopItem is a grouping key, a note with items under two CFOPs yields two
        ' rows, each with the sums of its own items. Example: items with earlier ST bases 40 and
        ' 60 in one CFOP and 25 in another give rows of 100 and 25.
        QueryBuilder.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        QueryBuilder.AppendLine("         Pessoa.Cd_IEstRg,")
        QueryBuilder.AppendLine("         Pessoa.No_TipoPessoa,")
        QueryBuilder.AppendLine("         NotaSaida.Dt_Emissao,")
        QueryBuilder.AppendLine("         UF.Ds_SiglaUF,")
        QueryBuilder.AppendLine("         TipoNF.Ds_ModeloNF,")
        QueryBuilder.AppendLine("         TipoNF.Ds_Serie,")
        QueryBuilder.AppendLine("         TipoNF.Cd_SubSerie,")
        QueryBuilder.AppendLine("         NotaSaida.No_Nota,")
        QueryBuilder.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        QueryBuilder.AppendLine("         NotaSaida.Ic_Cancelada")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra54NfRecebidaSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT    Pessoa.No_TipoPessoa        as NoTipoPessoa")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_CgcCpf            as CdCgcCpf")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF          as DsModeloNF")
        QueryBuilder.AppendLine("         ,NotaEntrada.Ds_Serie        as DsSerie")
        QueryBuilder.AppendLine("         ,NotaEntrada.No_Nota         as NoNota")
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.Cd_CfopItem as CdCfop")
        ' Maps the listed four-character situation codes to three-character ones exactly as
        ' written; any other value, NULL included, passes through unchanged. Example: '0202'
        ' becomes '060' and '0400' becomes '040'.
        QueryBuilder.AppendLine("         ,Case ItemNotaEntrada.No_SitTributaria")
        QueryBuilder.AppendLine("              When '0101' Then '000'")
        QueryBuilder.AppendLine("              When '0102' Then '000'")
        QueryBuilder.AppendLine("              When '0103' Then '000'")
        QueryBuilder.AppendLine("              When '0201' Then '060'")
        QueryBuilder.AppendLine("              When '0202' Then '060'")
        QueryBuilder.AppendLine("              When '0203' Then '060'")
        QueryBuilder.AppendLine("              When '0500' Then '060'")
        QueryBuilder.AppendLine("              When '0300' Then '060'")
        QueryBuilder.AppendLine("              When '0400' Then '040'")
        QueryBuilder.AppendLine("              When '0900' Then '090'")
        QueryBuilder.AppendLine("              Else ItemNotaEntrada.No_SitTributaria")
        QueryBuilder.AppendLine("         End As NoSitTributaria")
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.No_Item as NoItem")
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.Cd_ProdutoItem as CdProdutoItem")
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.Qt_UnidadeItem as QtUnidadeItem")
        ' Read once while building the text: the setting's value at build time decides which
        ' formula the query carries, so a text built before the setting changes keeps the earlier
        ' formula.
        If Contexto.EmpresaUsuariaBO.IcIncluirSTNoRegistro54DoSintegra Then
            ' Net value = total - discount value - Round(total × discount % / 100, 2) - Round(qty
            ' × shared discount, 2) + Round(qty × expenses, 2) + Round(ST, 2) + Round(IPI, 2).
            ' Example: total 100, discount 2, 5 %, qty 4, shared discount 0.50, expenses 0.25, ST
            ' 3, IPI 1.50 gives 100 - 2 - 5 - 2 + 1 + 3 + 1.50 = 96.50.
            QueryBuilder.AppendLine("         ,ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) As VlTotal")
        Else
            ' Same formula without the ST and IPI terms: with the numbers above it gives 100 - 2 -
            ' 5 - 2 + 1 = 92.00.
            QueryBuilder.AppendLine("         ,ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) As VlTotal")
        End If
        ' IPI is also returned on its own, rounded to two places, whichever formula was chosen;
        ' under the first formula it is inside VlTotal as well.
        QueryBuilder.AppendLine("         ,Round(ItemNotaEntrada.Vl_IpiItem,2)               As VlIpiItem")
        ' Base and rate come from the item's entry-register fields rather than being computed in
        ' this query.
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada As VlBaseCalculoIcms")
        QueryBuilder.AppendLine("         ,ItemNotaEntrada.Tx_IcmsRegistroEntrada            As TxIcms")
        QueryBuilder.AppendLine("FROM     NotaEntrada")
        QueryBuilder.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        ' Inner join on CFOP: an item whose CFOP code has no row in the CFOP table is left out.
        QueryBuilder.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        QueryBuilder.AppendLine("         INNER JOIN Pessoa On NotaEntrada.Cd_Fornecedor = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaEntrada.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaEntrada.Cd_TipoNF = TipoNF.Cd_TipoNF")
        ' City and state are left-joined but no column from them is selected, so they do not
        ' remove rows, and they do not add any as long as each person matches at most one city
        ' row.
        QueryBuilder.AppendLine("         LEFT JOIN Cidade On Pessoa.Cd_Cidade = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         LEFT JOIN UF On Cidade.Cd_UF = UF.Cd_UF")
        QueryBuilder.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And NotaEntrada.Dt_Entrega = @DtReferencia ")
        ' Five model codes are accepted; there is no ORDER BY, so the caller gets rows in no fixed
        ' order.
        QueryBuilder.AppendLine(" And TipoNF.Ds_ModeloNF In ('1','4','6','22','55')")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra54NfEmitidaSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   NotaSaida.No_Nota               as NoNota")
        QueryBuilder.AppendLine("         ,NotaSaida.Cd_Destinatario            as CdPessoa")
        QueryBuilder.AppendLine("         ,NotaSaida.Dt_Emissao           as DtEmissao")
        QueryBuilder.AppendLine("         ,Pessoa.No_TipoPessoa           as NoTipoPessoa")
        QueryBuilder.AppendLine("         ,Pessoa.Cd_CgcCpf               as CdCgcCpf")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_ModeloNF             as DsModeloNF")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie             as CdSubSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Ds_Serie                as DsSerie")
        QueryBuilder.AppendLine("         ,TipoNF.Cd_SubSerie             as CdSubSerie")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.No_Item          as NoItem")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Cd_CfopItem      as CdCfopItem")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.No_SitTributaria as NoSitTributaria")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Cd_Produto       as CdProduto")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Qt_Unidade       as QtUnidade")
        ' Line value is quantity times unit price rounded to two places. Example: 2 × 1.234 =
        ' 2.468, rounded 2.47.
        QueryBuilder.AppendLine("         ,Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As VlItem")
        ' For the three operation codes listed, the rate, the computed value and the IPI are
        ' forced to 0; every other operation uses the item's own values.
        QueryBuilder.AppendLine("         ,Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        QueryBuilder.AppendLine("              Else ItemNotaSaida.Tx_Icms")
        QueryBuilder.AppendLine("         End As TxIcms")
        QueryBuilder.AppendLine("         ,Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        QueryBuilder.AppendLine("              Else Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * (ItemNotaSaida.Tx_BaseCalculo /100) * (ItemNotaSaida.Tx_Icms / 100),2)")
        QueryBuilder.AppendLine("         End As VlBaseCalculo")
        QueryBuilder.AppendLine("         ,Case When NotaSaida.Cd_Operacao IN (12,90,91) Then 0")
        QueryBuilder.AppendLine("              Else ItemNotaSaida.Vl_IPIItem")
        QueryBuilder.AppendLine("         End As VlIPIItem")
        QueryBuilder.AppendLine("         ,Vl_IcmsST as VlIcmsST,")
        QueryBuilder.AppendLine("         Produto.No_Tipo as NoTipo")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Vl_IPIItem as VlIPIItem")
        QueryBuilder.AppendLine("FROM     NotaSaida")
        ' Items are matched to their note on company, note number and invoice type, and each item
        ' to its product on company and product code; an item whose product row is missing is
        ' dropped.
        QueryBuilder.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        QueryBuilder.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        QueryBuilder.AppendLine("         INNER JOIN Pessoa On NotaSaida.Cd_Destinatario = Pessoa.Cd_Pessoa")
        QueryBuilder.AppendLine("         INNER JOIN Cidade On Pessoa.Cd_Cidade = Cidade.Cd_Cidade")
        QueryBuilder.AppendLine("         INNER JOIN UF On Cidade.Cd_UF = UF.Cd_UF")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaSaida.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaSaida.Cd_TipoNF = TipoNF.Cd_TipoNF")
        ' The day is compared after Convert to Date on both sides, so times are ignored; the
        ' status tests that follow treat a NULL status as 0.
        QueryBuilder.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) = Convert(Date, @DtReferencia) ")
        QueryBuilder.AppendLine(" And TipoNF.Ds_ModeloNF In ('1','55')")
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) NOT IN (2,5)")
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) <> 3")
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) <> 5")
        ' Sorted by note, then item number, so the items of one note arrive together and in item
        ' order.
        QueryBuilder.AppendLine("ORDER BY NotaSaida.No_Nota,")
        QueryBuilder.AppendLine("         ItemNotaSaida.No_Item")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra60CFSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        ' These columns carry the values the per-reduction queries below take as @DtMovimento,
        ' @NoImpressora and @QtContReducoes, plus the printer serial.
        QueryBuilder.AppendLine("SELECT   CupomFiscal.Dt_Movimento       as DtMovimento")
        QueryBuilder.AppendLine("         ,ECF.No_Serie                  as NoSerie")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_Impressora as NoImpressora")
        QueryBuilder.AppendLine("         ,CupomFiscal.Qt_ContReducoes   as QtContReducoes")
        QueryBuilder.AppendLine("FROM     ItemCupomFiscal")
        ' Inner join to ECF: a printer number with no ECF row for the company drops its coupons
        ' from the list.
        QueryBuilder.AppendLine("         INNER JOIN ECF On ItemCupomFiscal.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And ItemCupomFiscal.No_Impressora = ECF.No_Impressora")
        QueryBuilder.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        QueryBuilder.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        ' Item and coupon must agree on company, printer, coupon number and emission date; the
        ' rows come from the items, so a coupon with no item is not listed.
        QueryBuilder.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        QueryBuilder.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' BETWEEN includes both ends, so coupons moved on @DtInicio and on @DtFinal are both read.
        QueryBuilder.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal ")
        ' Both the item and its coupon must be unmarked as deleted: a deleted coupon hides all its
        ' items, and a coupon whose items are all deleted disappears.
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        ' No aggregate is selected, so GROUP BY works as DISTINCT here: the many items of one
        ' reduction collapse into a single row.
        QueryBuilder.AppendLine("GROUP BY CupomFiscal.Dt_Movimento,")
        QueryBuilder.AppendLine("         ECF.No_Serie,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_Impressora,")
        QueryBuilder.AppendLine("         CupomFiscal.Qt_ContReducoes")
        ' Ordered by printer, then movement date, so each printer's reductions come in date order.
        QueryBuilder.AppendLine("ORDER BY ItemCupomFiscal.No_Impressora,")
        QueryBuilder.AppendLine("         CupomFiscal.Dt_Movimento")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra60CFMSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        ' MapaResumoECF.* returns every summary column; the aliases add names without underscores
        ' and expose Dt_Movimento as DtEmissao.
        QueryBuilder.AppendLine("SELECT MapaResumoECF.* ")
        QueryBuilder.AppendLine("       ,MapaResumoECF.Dt_Movimento                   as DtEmissao")
        QueryBuilder.AppendLine("       ,MapaResumoECF.No_CupomFiscalInicial          as NoCupomFiscalInicial")
        QueryBuilder.AppendLine("       ,MapaResumoECF.No_CupomFiscalFinal            as NoCupomFiscalFinal")
        QueryBuilder.AppendLine("       ,MapaResumoECF.Qt_ContReducoes                as QtContReducoes")
        QueryBuilder.AppendLine("       ,MapaResumoECF.No_ContadorReinicioDeOperacao  as NoContadorReinicioDeOperacao")
        QueryBuilder.AppendLine("       ,MapaResumoECF.Vl_GTotalFinal                 as VlGTotalFinal")
        QueryBuilder.AppendLine("       ,MapaResumoECF.Vl_GTotalInicial               as VlGTotalInicial")
        QueryBuilder.AppendLine("       ,ECF.No_Serie                                 as NoSerie")
        QueryBuilder.AppendLine("FROM   MapaResumoECF")
        QueryBuilder.AppendLine("       INNER JOIN ECF On MapaResumoECF.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("          And MapaResumoECF.No_Impressora = ECF.No_Impressora")
        ' All four keys must match; when no summary was recorded for that reduction the result is
        ' empty.
        QueryBuilder.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("       And MapaResumoECF.No_Impressora = @NoImpressora ")
        QueryBuilder.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        QueryBuilder.AppendLine("       And MapaResumoECF.Qt_ContReducoes = @QtContReducoes ")

        Return QueryBuilder.ToString

    End Function

    ''' <summary>
    ''' Returns summary rows for the same four keys as _registroSintegra60CFMSQL, aliasing the
    ''' cancellation, discount, service and exemption totals and the twenty tax slots.
    ''' </summary>
    Friend Shared Function _registroSintegra60CFASQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT MapaResumoECF.*")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Dt_Movimento          as DtEmissao           ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_Cancelamentos      as VlCancelamentos     ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_Descontos          as VlDescontos         ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_Servicos           as VlServicos          ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_SubTrib            as VlSubTrib           ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_Isentas            as VlIsentas           ")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_NaoIncidencia      as VlNaoIncidencia     ")
        ' Each of the twenty slots is returned as three aliased columns, TpTnn, VlTnn and AlTnn
        ' with nn from 01 to 20, so a caller can build the names in a loop.
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T01 as TpT01")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T01 as VlT01")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T01 as AlT01")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T02 as TpT02")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T02 as VlT02")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T02 as AlT02")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T03 as TpT03")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T03 as VlT03")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T03 as AlT03")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T04 as TpT04")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T04 as VlT04")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T04 as AlT04")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T05 as TpT05")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T05 as VlT05")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T05 as AlT05")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T06 as TpT06")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T06 as VlT06")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T06 as AlT06")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T07 as TpT07")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T07 as VlT07")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T07 as AlT07")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T08 as TpT08")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T08 as VlT08")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T08 as AlT08")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T09 as TpT09")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T09 as VlT09")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T09 as AlT09")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T10 as TpT10")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T10 as VlT10")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T10 as AlT10")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T11 as TpT11")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T11 as VlT11")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T11 as AlT11")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T12 as TpT12")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T12 as VlT12")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T12 as AlT12")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T13 as TpT13")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T13 as VlT13")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T13 as AlT13")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T14 as TpT14")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T14 as VlT14")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T14 as AlT14")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T15 as TpT15")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T15 as VlT15")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T15 as AlT15")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T16 as TpT16")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T16 as VlT16")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T16 as AlT16")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T17 as TpT17")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T17 as VlT17")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T17 as AlT17")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T18 as TpT18")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T18 as VlT18")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T18 as AlT18")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T19 as TpT19")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T19 as VlT19")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T19 as AlT19")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Tp_T20 as TpT20")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Vl_T20 as VlT20")
        QueryBuilder.AppendLine("      ,MapaResumoECF.Al_T20 as AlT20")
        QueryBuilder.AppendLine("      ,ECF.No_Serie as NoSerie")
        QueryBuilder.AppendLine("FROM   MapaResumoECF")
        QueryBuilder.AppendLine("       INNER JOIN ECF On MapaResumoECF.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("          And MapaResumoECF.No_Impressora = ECF.No_Impressora")
        ' Keys are the same as in the preceding summary query, so both read the same summary rows
        ' for one reduction.
        QueryBuilder.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("       And MapaResumoECF.No_Impressora = @NoImpressora ")
        QueryBuilder.AppendLine("       And MapaResumoECF.Dt_Movimento = @DtMovimento")
        QueryBuilder.AppendLine("       And MapaResumoECF.Qt_ContReducoes = @QtContReducoes ")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra60CFDSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto       as CdProduto ")
        QueryBuilder.AppendLine("         ,Produto.Nm_Produto              as NmProduto ")
        QueryBuilder.AppendLine("         ,CupomFiscal.Dt_Movimento        as DtMovimento ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_TribIcms     as NoTribIcms ")
        QueryBuilder.AppendLine("         ,Produto.No_Tipo                 as NoTipo ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_Impressora   as NoImpressora ")
        QueryBuilder.AppendLine("         ,ECF.No_Serie                    as NoSerie")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_BaseCalculo  as TxBaseCalculo ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_Icms         as TxIcms ")
        ' Quantities are summed as stored, while values are rounded per item before summing: two
        ' items of 1 × 0.004 give VlTotal 0.00, not the 0.01 a rounded total of 0.008 would give.
        QueryBuilder.AppendLine("         ,Sum(ItemCupomFiscal.Qt_Unidade) as QtTotal")
        QueryBuilder.AppendLine("         ,Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2)) As VlTotal")
        QueryBuilder.AppendLine("FROM     ItemCupomFiscal")
        ' This join matches the company, like the Produto joins in the other coupon
        ' queries.
        QueryBuilder.AppendLine("         INNER JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        ' Left join to ECF: items of a printer with no ECF row stay in the result with NoSerie
        ' NULL, unlike the item-level query below, which drops them.
        QueryBuilder.AppendLine("         LEFT JOIN  ECF On ItemCupomFiscal.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemCupomFiscal.No_Impressora = ECF.No_Impressora")
        ' Items reach the coupon's movement date, reduction counter and deletion flag through this
        ' four-key match; an item whose coupon row is missing is left out.
        QueryBuilder.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        QueryBuilder.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        QueryBuilder.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        QueryBuilder.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora ")
        QueryBuilder.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        ' Only products of type 1 are totalled; the item-level and range queries below apply the
        ' same filter.
        QueryBuilder.AppendLine("         And Produto.No_Tipo = 1")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        ' The reduction counter is tested on the coupon, so coupons of the same printer and day
        ' under another reduction are kept apart.
        QueryBuilder.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes ")
        ' One row per distinct product, tax code, base and rate: a product sold at two rates
        ' within one reduction yields two rows.
        QueryBuilder.AppendLine("GROUP BY ItemCupomFiscal.Cd_Produto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         CupomFiscal.Dt_Movimento,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_TribIcms,")
        QueryBuilder.AppendLine("         Produto.No_Tipo,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_Impressora,")
        QueryBuilder.AppendLine("         ECF.No_Serie,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.Tx_BaseCalculo,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.Tx_Icms")
        ' Sorted by product, then date and printer.
        QueryBuilder.AppendLine("ORDER BY ItemCupomFiscal.Cd_Produto,")
        QueryBuilder.AppendLine("         CupomFiscal.Dt_Movimento,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_Impressora")

        Return QueryBuilder.ToString

    End Function

    ''' <summary>
    ''' Returns the individual non-deleted coupon items of one printer, movement date and reduction
    ''' counter, for products of type 1, with price and tax fields; it needs the same four
    ''' parameters as the summary queries.
    ''' </summary>
    Friend Shared Function _registroSintegra60CFISQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   CupomFiscal.Dt_Movimento        as DtMovimento ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_Impressora  as NoImpressora")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_CupomFiscal as NoCupomFiscal")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_Item        as NoItem")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Cd_Produto     as CdProduto")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Qt_Unidade     as QtUnidade")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Vl_UnitVenda   as VlUnitVenda")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_BaseCalculo as TxBaseCalculo")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_Icms        as TxIcms")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_TribIcms    as NoTribIcms")
        QueryBuilder.AppendLine("         ,Produto.No_Tipo                as NoTipo")
        QueryBuilder.AppendLine("         ,ECF.No_Serie                   as NoSerie")
        QueryBuilder.AppendLine("FROM     ItemCupomFiscal")
        ' Inner joins to Produto and ECF drop an item whose product or printer has no row for the
        ' company.
        QueryBuilder.AppendLine("         INNER JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        QueryBuilder.AppendLine("         INNER JOIN ECF On ItemCupomFiscal.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And ItemCupomFiscal.No_Impressora = ECF.No_Impressora")
        QueryBuilder.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        QueryBuilder.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        QueryBuilder.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        ' The company is tested on the item here and on the coupon in the totals query; the join
        ' on Cd_PessoaUsuaria makes both the same.
        QueryBuilder.AppendLine("WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.No_Impressora = @NoImpressora ")
        QueryBuilder.AppendLine("         And Produto.No_Tipo = 1")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes ")
        ' Ordered by movement date and coupon number only, so items of one coupon come together
        ' but their order among themselves is not set by the query.
        QueryBuilder.AppendLine("ORDER BY CupomFiscal.Dt_Movimento,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_CupomFiscal")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra60CFRSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto       as CdProduto ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_Impressora   as NoImpressora ")
        QueryBuilder.AppendLine("         ,CupomFiscal.Dt_Movimento        as DtMovimento ")
        QueryBuilder.AppendLine("         ,Produto.Nm_Produto              as NmProduto ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.No_TribIcms     as NoTribIcms ")
        QueryBuilder.AppendLine("         ,Produto.No_Tipo                 as NoTipo ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_BaseCalculo  as TxBaseCalculo ")
        QueryBuilder.AppendLine("         ,ItemCupomFiscal.Tx_Icms         as TxIcms ")
        QueryBuilder.AppendLine("         ,Sum(ItemCupomFiscal.Qt_Unidade) as QtTotal")
        ' Values are rounded per item before summing, as in _registroSintegra60CFDSQL.
        QueryBuilder.AppendLine("         ,Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2)) As VlTotal")
        QueryBuilder.AppendLine("FROM     ItemCupomFiscal")
        QueryBuilder.AppendLine("         INNER JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        QueryBuilder.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        QueryBuilder.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        QueryBuilder.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        QueryBuilder.AppendLine("WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Both ends of the range are included; a printer's coupons under several reductions on one
        ' day add into one row, since the reduction counter is not a grouping key.
        QueryBuilder.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("         And Produto.No_Tipo = 1")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("GROUP BY ItemCupomFiscal.Cd_Produto,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_Impressora,")
        QueryBuilder.AppendLine("         CupomFiscal.Dt_Movimento,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.No_TribIcms,")
        QueryBuilder.AppendLine("         Produto.No_Tipo,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.Tx_BaseCalculo,")
        QueryBuilder.AppendLine("         ItemCupomFiscal.Tx_Icms")
        QueryBuilder.AppendLine("ORDER BY ItemCupomFiscal.Cd_Produto,")
        QueryBuilder.AppendLine("         CupomFiscal.Dt_Movimento")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra61NSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT NotaSaida.Dt_Emissao As DtEmissao")
        QueryBuilder.AppendLine("      ,NotaSaida.No_Nota As NoNota")
        QueryBuilder.AppendLine("      ,TipoNF.Ds_ModeloNF As DsModeloNF")
        QueryBuilder.AppendLine("      ,TipoNF.Ds_Serie As DsSerie")
        QueryBuilder.AppendLine("      ,TipoNF.Cd_SubSerie As CdSubSerie")
        QueryBuilder.AppendLine("      ,RegistroDeSaidaICMS.Tx_Icms As TxIcms")
        QueryBuilder.AppendLine("      ,Min(NotaSaida.No_Nota) As NoNotaInicial")
        QueryBuilder.AppendLine("      ,Max(NotaSaida.No_Nota) As NoNotaFinal")
        ' Sums run over the RegistroDeSaidaICMS rows joined to each note; several register rows
        ' with the same rate add into one group.
        QueryBuilder.AppendLine("      ,Sum(RegistroDeSaidaICMS.Vl_Contabil) As VlContabil")
        QueryBuilder.AppendLine("      ,Sum(RegistroDeSaidaICMS.Vl_BaseCalculoICMS) As VlBaseCalculoICMS")
        QueryBuilder.AppendLine("      ,Sum(RegistroDeSaidaICMS.Vl_Icms) As VlIcms")
        QueryBuilder.AppendLine("      ,Sum(RegistroDeSaidaICMS.Vl_IsentasOuNaoTributada) As VlIsentasOuNaoTributada")
        QueryBuilder.AppendLine("      ,Sum(RegistroDeSaidaICMS.Vl_Outras) As VlOutras")
        QueryBuilder.AppendLine("FROM  NotaSaida")
        QueryBuilder.AppendLine("      INNER JOIN TipoNF On NotaSaida.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                 And NotaSaida.Cd_TipoNF = TipoNF.Cd_TipoNF")
        ' A register row joins when its initial document number equals the note number for the
        ' same company and invoice type; notes without such a row are left out.
        QueryBuilder.AppendLine("      INNER JOIN RegistroDeSaidaICMS ON RegistroDeSaidaICMS.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                 And RegistroDeSaidaICMS.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("                 And RegistroDeSaidaICMS.No_DocumentoFiscalInicial = NotaSaida.No_Nota")
        QueryBuilder.AppendLine("WHERE NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Both sides are cut to a date, so the time of issue does not matter.
        QueryBuilder.AppendLine("      And Convert(Date,NotaSaida.Dt_Emissao) = Convert(Date, @DtReferencia)")
        QueryBuilder.AppendLine("      And TipoNF.Ds_ModeloNF IN ('2', '65')")
        ' Every selected column that is not aggregated is listed here; adding one to the select
        ' list needs it added here too.
        QueryBuilder.AppendLine("GROUP BY NotaSaida.Dt_Emissao,")
        QueryBuilder.AppendLine("         NotaSaida.No_Nota,")
        QueryBuilder.AppendLine("         TipoNF.Ds_ModeloNF,")
        QueryBuilder.AppendLine("         TipoNF.Ds_Serie,")
        QueryBuilder.AppendLine("         TipoNF.Cd_SubSerie,")
        QueryBuilder.AppendLine("         RegistroDeSaidaICMS.Tx_Icms")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra61RSQL() As String

        Dim QueryBuilder As New StringBuilder

        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   ItemNotaSaida.Cd_Produto        as CdProduto")
        QueryBuilder.AppendLine("         ,ItemNotaSaida.Tx_Icms          as TxIcms")
        QueryBuilder.AppendLine("         ,SUM(ItemNotaSaida.Qt_Unidade)  as QtUnidade")
        QueryBuilder.AppendLine("         ,SUM(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotal")
        ' Since Tx_Icms is a grouping key, every row of a group has the same rate, so
        ' VlBaseCalculo equals VlTotal when the rate is above 0 and is 0 when it is 0 or NULL.
        ' Example: two lines of 10.00 at rate 17 give VlTotal and VlBaseCalculo both 20.00.
        QueryBuilder.AppendLine("         ,SUM(Case When Tx_Icms > 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        QueryBuilder.AppendLine("          Else 0")
        QueryBuilder.AppendLine("             End) As VlBaseCalculo")
        QueryBuilder.AppendLine("FROM     ItemNotaSaida")
        QueryBuilder.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        QueryBuilder.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' The emission value is cut to a date before the range test, so notes issued at any time
        ' on the last day are included.
        QueryBuilder.AppendLine("         And CONVERT(Date, NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal ")
        ' Invoice types are chosen by their Cd_TipoNF codes rather than by model code as in the
        ' other note queries.
        QueryBuilder.AppendLine("         And NotaSaida.Cd_TipoNF IN (1,3,101,103,104,105)")
        ' A NULL status counts as 0, so invoices without NFe status are kept, as in record 54.
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) NOT IN (2,3,5)")
        QueryBuilder.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto,")
        QueryBuilder.AppendLine("         ItemNotaSaida.Tx_Icms")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra70SQL() As String

        Dim QueryBuilder As New StringBuilder

        ' Drops a #TempCTRC left from an earlier run in the same session, so the CREATE below does
        ' not fail on an existing table.
        QueryBuilder.AppendLine("        If object_id('tempdb..#TempCTRC') is not null")
        QueryBuilder.AppendLine("   drop table #TempCTRC")
        QueryBuilder.AppendLine("")
        ' Seventeen columns; the INSERTs below give no column list, so each must supply values in
        ' exactly this order, every NOT NULL column needs a value from every source, and values
        ' must fit the sizes, such as one character for DsSerie.
        QueryBuilder.AppendLine("CREATE TABLE #TempCTRC (")
        QueryBuilder.AppendLine("    NoTipoPessoa tinyint NULL,")
        QueryBuilder.AppendLine("    CdCgcCpf varchar(18) NULL,")
        QueryBuilder.AppendLine("    CdIEstRg varchar(25) NULL,")
        QueryBuilder.AppendLine("    DtEmissaoCtrc DateTime Not NULL,")
        QueryBuilder.AppendLine("    DsSiglaUF varchar(2) NULL,")
        QueryBuilder.AppendLine("    CdModelo Int Not NULL,")
        QueryBuilder.AppendLine("    DsSerie varchar(1) Not NULL,")
        QueryBuilder.AppendLine("    CdSubSerie Int NULL,")
        QueryBuilder.AppendLine("    NoCtrc Int Not NULL,")
        QueryBuilder.AppendLine("    CdCfop Int Not NULL,")
        QueryBuilder.AppendLine("    VlFrete money Not NULL,")
        QueryBuilder.AppendLine("    VlBaseCalculoIcms money Not NULL,")
        QueryBuilder.AppendLine("    VlIcms money Not NULL,")
        QueryBuilder.AppendLine("    VlIsenta money Not NULL,")
        QueryBuilder.AppendLine("    VlOutras money Not NULL,")
        QueryBuilder.AppendLine("    NoModalidadeFrete Int Not NULL,")
        QueryBuilder.AppendLine("    DsStatusCTe varchar(1) Not NULL) ")
        QueryBuilder.AppendLine("")
        ' Received documents: one row per CTRC row of the company whose emission date falls in the
        ' range, with the situation fixed at 'N'.
        QueryBuilder.AppendLine("INSERT INTO #TempCTRC")
        QueryBuilder.AppendLine("SELECT B.No_TipoPessoa As NoTipoPessoa ")
        QueryBuilder.AppendLine("       ,B.Cd_CgcCpf As CdCgcCpf ")
        QueryBuilder.AppendLine("       ,B.Cd_IEstRg As CdIEstRg ")
        QueryBuilder.AppendLine("       ,A.Dt_EmissaoCtrc As DtEmissaoCtrc ")
        QueryBuilder.AppendLine("       ,D.Ds_SiglaUF As DsSiglaUF ")
        QueryBuilder.AppendLine("       ,E.Cd_Modelo As CdModelo ")
        QueryBuilder.AppendLine("       ,E.Ds_Serie As DsSerie ")
        QueryBuilder.AppendLine("       ,E.Cd_SubSerie As CdSubSerie ")
        QueryBuilder.AppendLine("       ,A.No_Ctrc As NoCtrc ")
        QueryBuilder.AppendLine("       ,A.Cd_Cfop As CdCfop ")
        QueryBuilder.AppendLine("       ,A.Vl_Frete As VlFrete ")
        QueryBuilder.AppendLine("       ,A.Vl_BaseCalculoIcms As VlBaseCalculoIcms ")
        QueryBuilder.AppendLine("       ,A.Vl_Icms As VlIcms ")
        QueryBuilder.AppendLine("       ,A.Vl_Isenta As VlIsenta ")
        QueryBuilder.AppendLine("       ,A.Vl_Outras As VlOutras ")
        QueryBuilder.AppendLine("       ,A.No_ModalidadeFrete As NoModalidadeFrete ")
        QueryBuilder.AppendLine("       ,'N' As DsStatusCTe")
        QueryBuilder.AppendLine("FROM   CTRC A")
        ' B is the supplier of the document and gives the person fields, with its state through C
        ' and D.
        QueryBuilder.AppendLine("       INNER JOIN Pessoa B On B.Cd_Pessoa = A.Cd_Fornecedor")
        QueryBuilder.AppendLine("       INNER JOIN Cidade C On C.Cd_Cidade = B.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF D ON D.Cd_UF = C.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoCtrc E On E.Cd_TipoCtrc = A.Cd_TipoCtrc")
        ' The joins F to L select no column but still require the note supplier, the invoice type
        ' and the company's own person, each with a city and state; a CTRC row lacking any of them
        ' is not inserted.
        QueryBuilder.AppendLine("       INNER JOIN Pessoa F On F.Cd_Pessoa = A.Cd_FornecedorNF")
        QueryBuilder.AppendLine("       INNER JOIN Cidade G On G.Cd_Cidade = F.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF H ON H.Cd_UF = G.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoNF I On I.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                  And I.Cd_TipoNF = A.Cd_TipoNF")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa J ON J.Cd_Pessoa = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("       INNER JOIN Cidade K On K.Cd_Cidade = J.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF L ON L.Cd_UF = K.Cd_UF")
        QueryBuilder.AppendLine("WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Both range ends are included after the emission value is cut to a date.
        QueryBuilder.AppendLine("       And CONVERT(Date, A.Dt_EmissaoCtrc) Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("")
        ' Issued documents: the same columns taken from CTRCEmitido, with the client in place of
        ' the supplier and the issued number and date in place of the received ones.
        QueryBuilder.AppendLine("INSERT INTO #TempCTRC")
        QueryBuilder.AppendLine("SELECT B.No_TipoPessoa As NoTipoPessoa  ")
        QueryBuilder.AppendLine("       ,B.Cd_CgcCpf As CdCgcCpf ")
        QueryBuilder.AppendLine("       ,B.Cd_IEstRg As CdIEstRg ")
        QueryBuilder.AppendLine("       ,A.Dt_EmissaoCTRCEmitido As DtEmissaoCtrc ")
        QueryBuilder.AppendLine("       ,D.Ds_SiglaUF As DsSiglaUF ")
        QueryBuilder.AppendLine("       ,E.Cd_Modelo As CdModelo ")
        QueryBuilder.AppendLine("       ,E.Ds_Serie As DsSerie ")
        QueryBuilder.AppendLine("       ,E.Cd_SubSerie As CdSubSerie ")
        QueryBuilder.AppendLine("       ,A.No_CTRCEmitido As NoCtrc ")
        QueryBuilder.AppendLine("       ,A.Cd_Cfop As CdCfop ")
        QueryBuilder.AppendLine("       ,A.Vl_Frete As VlFrete ")
        QueryBuilder.AppendLine("       ,A.Vl_BaseCalculoIcms As VlBaseCalculoIcms ")
        QueryBuilder.AppendLine("       ,A.Vl_Icms As VlIcms ")
        QueryBuilder.AppendLine("       ,A.Vl_Isenta As VlIsenta ")
        QueryBuilder.AppendLine("       ,A.Vl_Outras As VlOutras ")
        QueryBuilder.AppendLine("       ,A.No_ModalidadeFrete As NoModalidadeFrete ")
        QueryBuilder.AppendLine("       ,'N' As DsStatusCTe")
        QueryBuilder.AppendLine("FROM   CTRCEmitido A")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa B On B.Cd_Pessoa = A.Cd_Cliente")
        QueryBuilder.AppendLine("       INNER JOIN Cidade C On C.Cd_Cidade = B.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF D On D.Cd_UF = C.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoCtrc E On E.Cd_TipoCtrc = A.Cd_TipoCtrc")
        ' As in the first insert, the joins F to L only filter: a row without the note client, the
        ' invoice type or the company's own person with city and state is skipped.
        QueryBuilder.AppendLine("       INNER JOIN Pessoa F On F.Cd_Pessoa = A.Cd_ClienteNF")
        QueryBuilder.AppendLine("       INNER JOIN Cidade G On G.Cd_Cidade = F.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF H On H.Cd_UF = G.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoNF I On I.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                  And I.Cd_TipoNF = A.Cd_TipoNF")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa J On A.Cd_PessoaUsuaria = J.Cd_Pessoa")
        QueryBuilder.AppendLine("       INNER JOIN Cidade K On K.Cd_Cidade = J.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF L On L.Cd_UF = K.Cd_UF")
        QueryBuilder.AppendLine("WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("       And CONVERT(Date, A.Dt_EmissaoCTRCEmitido) Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("")
        ' Issued CTe: the taker gives the person and state, the emission time is cut to a date,
        ' and fields with no source column get constant values.
        QueryBuilder.AppendLine("INSERT INTO #TempCTRC")
        QueryBuilder.AppendLine("Select Tomador.No_TipoPessoa As NoTipoPessoa")
        QueryBuilder.AppendLine("       ,Tomador.Cd_CgcCpf As CdCgcCpf")
        QueryBuilder.AppendLine("       ,Tomador.Cd_IEstRg As CdIEstRg ")
        QueryBuilder.AppendLine("       ,CONVERT(Date, A.Hr_Emissao) As DtEmissaoCtrc ")
        QueryBuilder.AppendLine("       ,UF.Ds_SiglaUF As DsSiglaUF")
        QueryBuilder.AppendLine("       ,A.No_Modelo As CdModelo ")
        QueryBuilder.AppendLine("       ,A.No_Serie As DsSerie ")
        ' CdSubSerie accepts NULL in #TempCTRC, so CTe rows carry none; VlIsenta and VlOutras are
        ' NOT NULL and get 0 instead.
        QueryBuilder.AppendLine("       ,NULL As CdSubSerie ")
        QueryBuilder.AppendLine("       ,A.No_CTe As NoCtrc")
        QueryBuilder.AppendLine("       ,A.Cd_Cfop As CdCfop ")
        QueryBuilder.AppendLine("       ,A.Vl_Frete As VlFrete ")
        QueryBuilder.AppendLine("       ,A.Vl_BaseCalculoIcms As VlBaseCalculoIcms ")
        QueryBuilder.AppendLine("       ,A.Vl_Icms As VlIcms ")
        QueryBuilder.AppendLine("       ,0 As VlIsenta ")
        QueryBuilder.AppendLine("       ,0 As VlOutras ")
        QueryBuilder.AppendLine("       ,1 As NoModalidadeFrete --Modalidade do frete - 1 - CIF, 2 - FOB ou 0 - OUTROS")
        ' Maps No_StatusCTe exactly as written: 1 and 4 give 'N', 2 gives 'S', 3 gives '2', 5
        ' gives '4', and any other value or NULL gives 'N', so DsStatusCTe is never NULL, as its
        ' NOT NULL column requires.
        QueryBuilder.AppendLine(vbTab & "   ,Case A.No_StatusCTe")
        QueryBuilder.AppendLine(vbTab & "         When 1 Then 'N'")
        QueryBuilder.AppendLine(vbTab & "         When 2 Then 'S'")
        QueryBuilder.AppendLine(vbTab & "         When 3 Then '2'")
        QueryBuilder.AppendLine(vbTab & "         When 4 Then 'N'")
        QueryBuilder.AppendLine(vbTab & "         When 5 Then '4'")
        QueryBuilder.AppendLine(vbTab & "    Else 'N' End As DsStatusCTe")
        QueryBuilder.AppendLine("From   CTe A")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa Tomador ON Tomador.Cd_Pessoa = A.Cd_PessoaTomador")
        QueryBuilder.AppendLine("       INNER Join Cidade On Cidade.Cd_Cidade = Tomador.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER Join UF ON UF.Cd_UF = Cidade.Cd_UF")
        ' Only CTe rows the company both owns and issued are read.
        QueryBuilder.AppendLine("WHERE A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        QueryBuilder.AppendLine("       And Cd_PessoaEmitente = @CdPessoaUsuaria")
        QueryBuilder.AppendLine("       And CONVERT(Date, A.Hr_Emissao) Between @DtInicio And @DtFinal")
        QueryBuilder.AppendLine(" ")
        ' The only statement of the batch that returns rows, so the caller's result has the
        ' seventeen #TempCTRC columns.
        QueryBuilder.AppendLine("Select *")
        QueryBuilder.AppendLine("FROM    #TempCTRC")
        QueryBuilder.AppendLine(" ")
        ' Drops the temp table once its rows have been read, so the session does not keep it after
        ' the batch.
        QueryBuilder.AppendLine("   If object_id('tempdb..#TempCTRC') is not null")
        QueryBuilder.AppendLine("   drop table #TempCTRC")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra71SQL() As String

        Dim QueryBuilder As New StringBuilder

        ' B is the client, with its state through C and D; E gives model, series and subseries of
        ' the transport document type.
        QueryBuilder.AppendLine("Select B.No_TipoPessoa As NoTipoPessoa")
        QueryBuilder.AppendLine("       ,B.Cd_CgcCpf As CdCgcCpf")
        QueryBuilder.AppendLine("       ,B.Cd_IEstRg As CdIEstRg")
        QueryBuilder.AppendLine("       ,A.Dt_EmissaoCTRCEmitido As DtEmissaoCtrc")
        QueryBuilder.AppendLine("       ,D.Ds_SiglaUF As DsSiglaUF")
        QueryBuilder.AppendLine("       ,E.Cd_Modelo As CdModelo")
        QueryBuilder.AppendLine("       ,E.Ds_Serie As DsSerie")
        QueryBuilder.AppendLine("       ,E.Cd_SubSerie As CdSubSerie")
        QueryBuilder.AppendLine("       ,A.No_CTRCEmitido As NoCtrc")
        ' The note-side fields come from F, the note client, with its state through G and H; the
        ' note's model and series come from the invoice type I.
        QueryBuilder.AppendLine("       ,H.Ds_SiglaUF As DsSiglaUfNF")
        QueryBuilder.AppendLine("       ,F.Cd_CgcCpf As CdCgcCpfNF")
        QueryBuilder.AppendLine("       ,F.Cd_IEstRg As CdIEstRgNF")
        QueryBuilder.AppendLine("       ,A.Dt_EmissaoNF As DtEmissaoNF")
        QueryBuilder.AppendLine("       ,I.Ds_ModeloNF As DsModeloNF")
        QueryBuilder.AppendLine("       ,I.Ds_Serie As DsSerieNF")
        QueryBuilder.AppendLine("       ,A.No_Nf As NoNf")
        QueryBuilder.AppendLine("       ,A.Vl_Nf As VlNf")
        ' J, K and L give the company's own registration numbers and state.
        QueryBuilder.AppendLine("       ,J.Cd_CgcCpf As CdCgcCpfEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,J.Cd_IEstRg As CdIEstRgEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,L.Ds_SiglaUF As DsSiglaUFEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,F.Cd_CgcCpf As CdCgcCpfNF")
        QueryBuilder.AppendLine("       ,F.Cd_IEstRg As CdIEstRgNF")
        QueryBuilder.AppendLine("FROM   CTRCEmitido A")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa B On B.Cd_Pessoa = A.Cd_Cliente")
        QueryBuilder.AppendLine("       INNER JOIN Cidade C On C.Cd_Cidade = B.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF D On D.Cd_UF = C.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoCtrc E On E.Cd_TipoCtrc = A.Cd_TipoCtrc")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa F On F.Cd_Pessoa = A.Cd_ClienteNF")
        QueryBuilder.AppendLine("       INNER JOIN Cidade G On G.Cd_Cidade = F.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF H On H.Cd_UF = G.Cd_UF")
        QueryBuilder.AppendLine("       INNER JOIN TipoNF I On I.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("             And I.Cd_TipoNF = A.Cd_TipoNF")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa J On A.Cd_PessoaUsuaria = J.Cd_Pessoa")
        QueryBuilder.AppendLine("       INNER JOIN Cidade K On K.Cd_Cidade = J.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF L On L.Cd_UF = K.Cd_UF")
        QueryBuilder.AppendLine("WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Both ends of the range are included, the emission value being cut to a date first.
        QueryBuilder.AppendLine("       And CONVERT(Date, A.Dt_EmissaoCTRCEmitido) Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("")
        ' UNION ALL pairs columns by position and takes names from the first select; both branches
        ' have 22 columns in the same order, so a column added to one needs a matching column at
        ' the same place in the other. Rows repeated across branches are kept.
        QueryBuilder.AppendLine("UNION ALL")
        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("Select  Tomador.No_TipoPessoa As NoTipoPessoa")
        QueryBuilder.AppendLine("       ,Tomador.Cd_CgcCpf As CdCgcCpf")
        QueryBuilder.AppendLine("       ,Tomador.Cd_IEstRg As CdIEstRg")
        ' The CTe branch uses the emission time cut to a date both as the document date and as the
        ' note date.
        QueryBuilder.AppendLine("       ,Convert(Date, A.Hr_Emissao) As DtEmissaoCtrc")
        QueryBuilder.AppendLine("       ,UFTomador.Ds_SiglaUF As DsSiglaUF")
        QueryBuilder.AppendLine("       ,A.No_Modelo As CdModelo")
        QueryBuilder.AppendLine("       ,A.No_Serie As DsSerie")
        QueryBuilder.AppendLine("       ,NULL As CdSubSerie")
        QueryBuilder.AppendLine("       ,A.No_CTe As NoCtrc")
        ' When No_Tomador is 3, the note-side state comes from the person found through the CNPJ
        ' in the note key; for any other value, NULL included, it comes from the CTe recipient.
        QueryBuilder.AppendLine(vbTab & "   ,Case A.No_Tomador")
        QueryBuilder.AppendLine("             When 3 Then UFRemetentetNota.Ds_SiglaUF" & vbTab & "-- quando o Destinatário é o tomador")
        QueryBuilder.AppendLine(vbTab & "    Else UFDestinatario.Ds_SiglaUF" & vbTab & vbTab & "-- quando o remetente é o tomador")
        QueryBuilder.AppendLine("        End As DsSiglaUfNF")
        QueryBuilder.AppendLine("       ,Case A.No_Tomador")
        QueryBuilder.AppendLine("             When 3 Then RemetenteNota.Cd_CgcCpf" & vbTab & "-- quando o Destinatário é o tomador")
        QueryBuilder.AppendLine(vbTab & "    Else Destinatario.Cd_CgcCpf" & vbTab & vbTab & "-- quando o remetente é o tomador")
        QueryBuilder.AppendLine("        End As CdCgcCpfNF" & vbTab & "   ")
        QueryBuilder.AppendLine(vbTab & "   ,Case A.No_Tomador")
        QueryBuilder.AppendLine("             When 3 Then RemetenteNota.Cd_IEstRg" & vbTab & "-- quando o Destinatário é o tomador")
        QueryBuilder.AppendLine(vbTab & "    Else Destinatario.Cd_IEstRg" & vbTab & vbTab & "-- quando o remetente é o tomador")
        QueryBuilder.AppendLine("        End As CdIEstRgNF" & vbTab & "   ")
        QueryBuilder.AppendLine("       ,Convert(Date, A.Hr_Emissao) As DtEmissaoNF")
        ' Characters 21-22, 23-25 and 29-34 of Ds_ChaveNFe are returned as model, series and
        ' number, so NoNf holds at most six characters.
        QueryBuilder.AppendLine("       ,SUBSTRING(N.Ds_ChaveNFe,21,2) As DsModeloNF")
        QueryBuilder.AppendLine("       ,SUBSTRING(N.Ds_ChaveNFe,23,3) As DsSerieNF")
        QueryBuilder.AppendLine("       ,SUBSTRING(N.Ds_ChaveNFe,29,6) As NoNf")
        QueryBuilder.AppendLine("       ,N.Vl_NFe As VlNf")
        ' Constant values fill the three company columns and the last two columns of this branch.
        QueryBuilder.AppendLine("       ,'0' As CdCgcCpfEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,'0' As CdIEstRgEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,'  ' As DsSiglaUFEmpresaUsuaria")
        QueryBuilder.AppendLine("       ,'0' As CdCgcCpfNF")
        QueryBuilder.AppendLine("       ,'0' As CdIEstRgNF")
        QueryBuilder.AppendLine("FROM   CTe A")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa Destinatario ON Destinatario.Cd_Pessoa = A.Cd_PessoaDestinatario")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa RemetenteCTe ON RemetenteCTe.Cd_Pessoa = A.Cd_PessoaRemetente")
        QueryBuilder.AppendLine("       INNER JOIN Pessoa Tomador ON Tomador.Cd_Pessoa = A.Cd_PessoaTomador")
        QueryBuilder.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Tomador.Cd_Cidade")
        QueryBuilder.AppendLine("       INNER JOIN UF UFTomador On UFTomador.Cd_UF = Cidade.Cd_UF")
        ' A CTe with several NFeCTe rows yields one row per linked note; a CTe with none is left
        ' out by this inner join.
        QueryBuilder.AppendLine(vbTab & "   INNER JOIN NFeCTe N ON N.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine(vbTab & "             And N.Cd_PessoaEmitente = A.Cd_PessoaEmitente")
        QueryBuilder.AppendLine(vbTab & vbTab & vbTab & vbTab & " And N.Cd_TipoCTe = A.Cd_TipoCTe")
        QueryBuilder.AppendLine(vbTab & vbTab & vbTab & vbTab & " And N.No_CTe = A.No_CTe")
        ' Matches the person whose CNPJ, with '.', '/' and '-' removed, equals the 14 characters
        ' at positions 7-20 of the key; '12.345.678/0001-90' becomes '12345678000190'. Being a
        ' left join, no match leaves RemetenteNota fields NULL, while several persons with that
        ' CNPJ each produce a row.
        QueryBuilder.AppendLine("       LEFT JOIN Pessoa RemetenteNota ON REPLACE(REPLACE(REPLACE(RemetenteNota.Cd_CgcCpf, '.', ''),'/',''),'-','') = SUBSTRING(N.Ds_ChaveNFe,7,14)")
        ' The note sender's state is read through the person's own Cd_UF, not through a city as
        ' for the taker.
        QueryBuilder.AppendLine("       LEFT JOIN UF UFRemetentetNota On UFRemetentetNota.Cd_UF = RemetenteNota.Cd_UF")
        ' The recipient's state is left-joined the same way, so a missing state gives NULL rather
        ' than dropping the row.
        QueryBuilder.AppendLine(vbTab & "   LEFT JOIN UF UFDestinatario On UFDestinatario.Cd_UF = Destinatario.Cd_UF")
        QueryBuilder.AppendLine("WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' As in the transport-document batch, only CTe rows the company both owns and issued are
        ' read.
        QueryBuilder.AppendLine("       And A.Cd_PessoaEmitente = @CdPessoaUsuaria")
        QueryBuilder.AppendLine("       And CONVERT(Date, A.Hr_Emissao) Between @DtInicio And @DtFinal")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra74SQL() As String

        Dim QueryBuilder As New StringBuilder

        ' Drops a temp table left from an earlier run in the session so SELECT INTO can create it
        ' again.
        QueryBuilder.AppendLine("If object_id('tempdb..#CalculoEstoqueInventario74') is not NULL")
        QueryBuilder.AppendLine("DROP TABLE #CalculoEstoqueInventario74")
        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
        QueryBuilder.AppendLine("         Produto.Cd_PessoaUsuaria,")
        QueryBuilder.AppendLine("         Produto.Cd_Produto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
        QueryBuilder.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque,")
        ' Takes one barcode for the product from EAN13; a product without any gets NULL.
        QueryBuilder.AppendLine("         (SELECT Top 1 ")
        QueryBuilder.AppendLine("                 Cd_CodBarras ")
        QueryBuilder.AppendLine("          FROM   EAN13 ")
        QueryBuilder.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        QueryBuilder.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        ' Latest stock row on or before the inventory date: rows on days 10 and 20 with final
        ' quantities 5 and 3 and an inventory date of day 15 give 5; no row at or before that date
        ' gives 0 through IsNull.
        QueryBuilder.AppendLine("         IsNull((SELECT   TOP 1")
        QueryBuilder.AppendLine("                          Estoque.Qt_EstoqueFinal")
        QueryBuilder.AppendLine("                 FROM     Estoque")
        QueryBuilder.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        QueryBuilder.AppendLine("                          And Estoque.Dt_Movimento <= @DtInventarioEstoque ")
        QueryBuilder.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
        ' The cost comes from the same latest row as the quantity, found with the same filter and
        ' order; the two subqueries must stay alike so quantity and cost come from the same day.
        QueryBuilder.AppendLine("         IsNull((Select   TOP 1")
        QueryBuilder.AppendLine("                          Estoque.Vl_CustoMedioFinal")
        QueryBuilder.AppendLine("                 FROM     Estoque")
        QueryBuilder.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        QueryBuilder.AppendLine("                          And Estoque.Dt_Movimento <= @DtInventarioEstoque ")
        QueryBuilder.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
        ' SELECT INTO creates the temp table with the columns and types of this select.
        QueryBuilder.AppendLine("INTO     #CalculoEstoqueInventario74")
        QueryBuilder.AppendLine("FROM     Produto")
        ' Inner joins: a product without a group row, or whose company has no EmpresaUsuaria row,
        ' is not counted.
        QueryBuilder.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        QueryBuilder.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Row order in the temp table does not set the output order; the final select sorts again.
        QueryBuilder.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
        QueryBuilder.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   Cd_ContaGerencialEstoque             as CdContaGerencialEstoque")
        QueryBuilder.AppendLine("         ,Nm_GrupoProduto                     as NmGrupoProduto")
        QueryBuilder.AppendLine("         ,Cd_Produto                          as CdProduto")
        QueryBuilder.AppendLine("         ,Nm_Produto                          as NmProduto")
        QueryBuilder.AppendLine("         ,Cd_Unidade                          as CdUnidade")
        QueryBuilder.AppendLine("         ,Cd_CodBarras                        as CdCodBarras")
        QueryBuilder.AppendLine("         ,Qt_Estoque                          as QtEstoque")
        QueryBuilder.AppendLine("         ,Vl_CustoMedio                       as VlCustoMedio")
        ' Value is quantity times average cost rounded to two places: 4 × 2.50 = 10.00, and 3 ×
        ' 1.234 = 3.702, rounded 3.70.
        QueryBuilder.AppendLine("         ,Round(Qt_Estoque * Vl_CustoMedio,2) as VlTotal")
        QueryBuilder.AppendLine("FROM     #CalculoEstoqueInventario74")
        ' Products with zero or negative stock, including those with no stock row, are left out.
        QueryBuilder.AppendLine("where    Qt_Estoque > 0")
        QueryBuilder.AppendLine("ORDER BY Nm_GrupoProduto,")
        QueryBuilder.AppendLine("         Nm_Produto")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function _registroSintegra75SQL(ByVal DtInventarioEstoque As Date?, Optional ByVal IcSomenteCombustivel As Boolean = False) As String

        Dim QueryBuilder As New StringBuilder

        ' Drops a #ProdutoReg75 left from an earlier run in the session so the CREATE below
        ' succeeds.
        QueryBuilder.AppendLine("If object_id('tempdb..#ProdutoReg75') is not NULL")
        QueryBuilder.AppendLine("DROP TABLE #ProdutoReg75")
        QueryBuilder.AppendLine("")
        ' Eleven columns; every INSERT below supplies them without a column list, so each select
        ' list must keep this order.
        QueryBuilder.AppendLine("CREATE TABLE #ProdutoReg75(")
        QueryBuilder.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        QueryBuilder.AppendLine("    Cd_Produto int NOT NULL,")
        QueryBuilder.AppendLine("    Nm_Produto varchar(120) NOT NULL,")
        QueryBuilder.AppendLine("    No_Tipo tinyint NULL,")
        QueryBuilder.AppendLine("    Cd_Unidade varchar(2) NULL,")
        QueryBuilder.AppendLine("    No_SitTributaria varchar(3) NULL,")
        QueryBuilder.AppendLine("    Fl_VendBomba bit NOT NULL,")
        QueryBuilder.AppendLine("    No_TribIcms varchar(1) NULL,")
        QueryBuilder.AppendLine("    Tx_Icms real NULL,")
        QueryBuilder.AppendLine("    Tx_BaseCalculo float NULL,")
        QueryBuilder.AppendLine("    Cd_ProdutoSEF int NULL)")
        QueryBuilder.AppendLine("")
        ' Products of type 1 found on non-deleted coupon items of the range.
        QueryBuilder.AppendLine("INSERT INTO #ProdutoReg75")
        QueryBuilder.AppendLine("SELECT   Distinct")
        QueryBuilder.AppendLine("         Produto.Cd_PessoaUsuaria,")
        QueryBuilder.AppendLine("         Produto.Cd_Produto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         Produto.No_Tipo,")
        QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
        QueryBuilder.AppendLine("         Produto.No_SitTributaria,")
        QueryBuilder.AppendLine("         Produto.Fl_VendBomba,")
        QueryBuilder.AppendLine("         Produto.No_TribIcms,")
        QueryBuilder.AppendLine("         Produto.Tx_Icms,")
        QueryBuilder.AppendLine("         Produto.Tx_BaseCalculo,")
        QueryBuilder.AppendLine("         Produto.Cd_ProdutoSEF")
        QueryBuilder.AppendLine("FROM     ItemCupomFiscal")
        QueryBuilder.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        QueryBuilder.AppendLine("WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Dt_Emissao Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        QueryBuilder.AppendLine("         And Produto.No_Tipo = 1")
        QueryBuilder.AppendLine("")
        ' Products of types 1, 3 and 4 found on items of incoming notes delivered in the range
        ' with one of the listed models.
        QueryBuilder.AppendLine("INSERT INTO #ProdutoReg75")
        QueryBuilder.AppendLine("Select   Distinct")
        QueryBuilder.AppendLine("         Produto.Cd_PessoaUsuaria,")
        QueryBuilder.AppendLine("         Produto.Cd_Produto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         Produto.No_Tipo,")
        QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
        QueryBuilder.AppendLine("         Produto.No_SitTributaria,")
        QueryBuilder.AppendLine("         Produto.Fl_VendBomba,")
        QueryBuilder.AppendLine("         Produto.No_TribIcms,")
        QueryBuilder.AppendLine("         Produto.Tx_Icms,")
        QueryBuilder.AppendLine("         Produto.Tx_BaseCalculo,")
        QueryBuilder.AppendLine("         Produto.Cd_ProdutoSEF")
        QueryBuilder.AppendLine("FROM     ItemNotaEntrada")
        QueryBuilder.AppendLine("         INNER JOIN NotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        QueryBuilder.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaEntrada.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaEntrada.Cd_TipoNF = TipoNF.Cd_TipoNF")
        QueryBuilder.AppendLine("WHERE    ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And NotaEntrada.Dt_Entrega Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("         And Produto.No_Tipo In (1,3,4)")
        QueryBuilder.AppendLine("         And TipoNF.Ds_ModeloNF In ('1','4','6','21','22','55')")
        QueryBuilder.AppendLine("")
        ' Products found on items of issued notes of the listed models whose emission date, cut to
        ' a date, falls in the range.
        QueryBuilder.AppendLine("INSERT INTO #ProdutoReg75")
        QueryBuilder.AppendLine("SELECT   Distinct")
        QueryBuilder.AppendLine("         Produto.Cd_PessoaUsuaria,")
        QueryBuilder.AppendLine("         Produto.Cd_Produto,")
        QueryBuilder.AppendLine("         Produto.Nm_Produto,")
        QueryBuilder.AppendLine("         Produto.No_Tipo,")
        QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
        QueryBuilder.AppendLine("         Produto.No_SitTributaria,")
        QueryBuilder.AppendLine("         Produto.Fl_VendBomba,")
        QueryBuilder.AppendLine("         Produto.No_TribIcms,")
        QueryBuilder.AppendLine("         Produto.Tx_Icms,")
        QueryBuilder.AppendLine("         Produto.Tx_BaseCalculo,")
        QueryBuilder.AppendLine("         Produto.Cd_ProdutoSEF")
        QueryBuilder.AppendLine("FROM     ItemNotaSaida")
        QueryBuilder.AppendLine("         INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        QueryBuilder.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        QueryBuilder.AppendLine("         INNER JOIN TipoNF On NotaSaida.Cd_PessoaUsuaria = TipoNF.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And NotaSaida.Cd_TipoNF = TipoNF.Cd_TipoNF")
        QueryBuilder.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        QueryBuilder.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        QueryBuilder.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And CONVERT(Date, Dt_Emissao) Between @DtInicio And @DtFinal ")
        QueryBuilder.AppendLine("         And TipoNF.Ds_ModeloNF In ('1','55','65')")
        ' A NULL status counts as 0, so the products of issued invoices without NFe status, which
        ' record 54 lists, are added here too.
        QueryBuilder.AppendLine("         And IsNull(NotaSaida.No_StatusNFe,0) NOT IN (2,3,5)")

        ' Only when an inventory date is given does the batch add products with stock; with
        ' Nothing the text has neither these statements nor the @DtInventarioEstoque parameter.
        If DtInventarioEstoque IsNot Nothing Then

            QueryBuilder.AppendLine("If object_id('tempdb..#ProdutoEmEstoque75') is not NULL")
            QueryBuilder.AppendLine("DROP TABLE #ProdutoEmEstoque75")
            QueryBuilder.AppendLine("")
            QueryBuilder.AppendLine("SELECT   Distinct")
            QueryBuilder.AppendLine("         Produto.Cd_PessoaUsuaria,")
            QueryBuilder.AppendLine("         Produto.Cd_Produto,")
            QueryBuilder.AppendLine("         Produto.Nm_Produto,")
            QueryBuilder.AppendLine("         Produto.No_Tipo,")
            QueryBuilder.AppendLine("         Produto.Cd_Unidade,")
            QueryBuilder.AppendLine("         Produto.No_SitTributaria,")
            QueryBuilder.AppendLine("         Produto.Fl_VendBomba,")
            QueryBuilder.AppendLine("         Produto.No_TribIcms,")
            QueryBuilder.AppendLine("         Produto.Tx_Icms,")
            QueryBuilder.AppendLine("         Produto.Tx_BaseCalculo,")
            QueryBuilder.AppendLine("         Produto.Cd_ProdutoSEF,")
            ' Same latest-row-on-or-before lookup as in the record-74 batch, with 0 when no stock
            ' row exists.
            QueryBuilder.AppendLine("         IsNull((SELECT   TOP 1")
            QueryBuilder.AppendLine("                          Estoque.Qt_EstoqueFinal")
            QueryBuilder.AppendLine("                 FROM     Estoque")
            QueryBuilder.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            QueryBuilder.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
            QueryBuilder.AppendLine("                          And Estoque.Dt_Movimento <= @DtInventarioEstoque")
            QueryBuilder.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Qt_Estoque")
            QueryBuilder.AppendLine("INTO     #ProdutoEmEstoque75")
            QueryBuilder.AppendLine("FROM     Produto")
            ' The group and company joins only filter, as in the record-74 batch, so both batches
            ' consider the same products.
            QueryBuilder.AppendLine("         INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            QueryBuilder.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            QueryBuilder.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            QueryBuilder.AppendLine("")
            ' The aliases here do not matter: an INSERT without a column list matches by position.
            QueryBuilder.AppendLine("INSERT INTO #ProdutoReg75")
            QueryBuilder.AppendLine("SELECT   Distinct")
            QueryBuilder.AppendLine("         Cd_PessoaUsuaria as CdPessoaUsuaria,")
            QueryBuilder.AppendLine("         Cd_Produto       as CdProduto,")
            QueryBuilder.AppendLine("         Nm_Produto       as NmProduto,")
            QueryBuilder.AppendLine("         No_Tipo          as NoTipo,")
            QueryBuilder.AppendLine("         Cd_Unidade       as CdUnidade,")
            QueryBuilder.AppendLine("         No_SitTributaria as NoSitTributaria,")
            QueryBuilder.AppendLine("         Fl_VendBomba     as FlVendBomba,")
            QueryBuilder.AppendLine("         No_TribIcms      as NoTribIcms,")
            QueryBuilder.AppendLine("         Tx_Icms          as TxIcms,")
            QueryBuilder.AppendLine("         Tx_BaseCalculo   as TxBaseCalculo,")
            QueryBuilder.AppendLine("         Cd_ProdutoSEF    as CdProdutoSEF")
            QueryBuilder.AppendLine("FROM     #ProdutoEmEstoque75")
            ' Only products with stock above 0 are added.
            QueryBuilder.AppendLine("where    Qt_Estoque > 0")

        End If

        QueryBuilder.AppendLine("")
        ' DISTINCT collapses a product that arrived from several sources into one row, since each
        ' insert can add the same product.
        QueryBuilder.AppendLine("SELECT   Distinct")
        QueryBuilder.AppendLine("          Cd_PessoaUsuaria  as CdPessoaUsuaria")
        QueryBuilder.AppendLine("         ,Cd_Produto        as CdProduto")
        QueryBuilder.AppendLine("         ,Nm_Produto        as NmProduto")
        QueryBuilder.AppendLine("         ,No_Tipo           as NoTipo")
        QueryBuilder.AppendLine("         ,Cd_Unidade        as CdUnidade")
        QueryBuilder.AppendLine("         ,No_SitTributaria  as NoSitTributaria")
        QueryBuilder.AppendLine("         ,Fl_VendBomba      as FlVendBomba")
        QueryBuilder.AppendLine("         ,No_TribIcms       as NoTribIcms")
        QueryBuilder.AppendLine("         ,Tx_Icms           as TxIcms")
        QueryBuilder.AppendLine("         ,Tx_BaseCalculo    as TxBaseCalculo")
        QueryBuilder.AppendLine("         ,Cd_ProdutoSEF     as CdProdutoSEF")
        QueryBuilder.AppendLine("FROM     #ProdutoReg75")

        ' Keeps only products with Fl_VendBomba other than 0 when requested; the filter sits on
        ' the final select, so the temp table still holds every product.
        If IcSomenteCombustivel Then
            QueryBuilder.AppendLine("WHERE    Fl_VendBomba <> 0")
        End If

        ' Sorted by product name only; products with equal names come in no fixed order.
        QueryBuilder.AppendLine("ORDER BY Nm_Produto")

        Return QueryBuilder.ToString

    End Function

    Friend Shared Function ObterValorProdutosSTSQL() As Decimal

        Dim QueryBuilder As New StringBuilder

        ' Builds the same SELECT over one entry's items as _ObterValorProdutosSTSQL, with
        ' @CdPessoaUsuaria and @NoEntrada.
        QueryBuilder.AppendLine("")
        QueryBuilder.AppendLine("SELECT   *")
        QueryBuilder.AppendLine("FROM     ItemNotaEntrada")
        QueryBuilder.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        QueryBuilder.AppendLine("         And No_Entrada = @NoEntrada")

        Return CDec(QueryBuilder.ToString)

    End Function

End Class
