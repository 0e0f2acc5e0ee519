' Builds the SQL Server statement text used to import card-administrator EDI files and TEF
' extracts. Every function is Friend Shared, holds no state and returns a new string from a
' StringBuilder; binding the @ parameters and running the text happen outside this class. The
' statements cover the file header (ArquivoEDI), its sales summaries (ResumoDeVendaEDI), their
' vouchers (ComprovanteDeVendaEDI), adjustments (AjusteEDI) and TEF extract rows (ExtratoTEF),
' with next-id, BINARY_CHECKSUM, insert, update and delete text for most of them. The inserts take
' their key columns as parameters, and the Max+1 queries give the next value for each table. Rows
' of one file are tied together by IdArquivoEDI, IdAdministradoraCartao and NoEstabelecimento:
' _atualizarArquivoEDISQL totals a file from its summaries,
' _obterSQLInsertComprovantesGeradosDeVendas copies vouchers onto receipt summaries, and
' _obterSQLSelectValidacoesCriticas reports mismatches between summaries and vouchers.
Imports System.Text
Imports BriviLio.Valor.Comum

Public Class ExtratoEDIDALSqlServer

#Region "SELECT"

    ''' <summary>
    ''' Returns one row with one column: the highest IdArquivoEDI plus one. On an empty ArquivoEDI
    ''' the Max is NULL and IsNull turns it into 0, so the result is 1. For example, a highest id of
    ''' 41 gives 42. The query only reads, so the value reflects the table as it stands when the
    ''' query runs.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorArquivoEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(Max(IdArquivoEDI),0) + 1 ")
        Sql.AppendLine("From   ArquivoEDI")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Builds an UPDATE of an ArquivoEDI row, followed in the same string by a conditional DELETE.
    ''' Each optional argument adds its SET item only when it differs from its type's default.
    ''' Nothing compares as 0 for Integer and Decimal and as Date.MinValue for Date, so passing a
    ''' real zero (for example QtRegistros = 0) leaves that column unchanged.
    ''' IdAdministradoraCartao, NoEstabelecimento and IdArquivoEDI never change the text; they
    ''' matter only as the values bound to their parameters.
    ''' </summary>
    Friend Shared Function _atualizarArquivoEDISQL(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer, ByVal IdArquivoEDI As Integer, Optional ByVal NmEmpresa As String = "", Optional ByVal NoTipoMovimento As Integer = Nothing, Optional ByVal QtRegistros As Decimal = Nothing, Optional ByVal VlTotalRotativo As Decimal = Nothing, Optional ByVal VlTotalParceladoSemJuros As Decimal = Nothing, Optional ByVal HrFinalImportacao As Date = Nothing) As String

        Dim Sql As New StringBuilder
        ' Records whether a SET item has been written yet. The first item is written without a
        ' leading comma, and items after it begin with one. For example, NoTipoMovimento = 3 and
        ' QtRegistros = 120 give "NoTipoMovimento =@NoTipoMovimento" and then ",QtRegistros
        ' =@QtRegistros".
        Dim Prefixos As Boolean = False

        Sql.AppendLine("UpDate ArquivoEDI")
        Sql.AppendLine("Set    ")

        ' String.Empty is the default for NmEmpresa, so an empty name means the column is not
        ' touched.
        If NmEmpresa <> String.Empty Then

            If Not Prefixos Then

                Sql.AppendLine("       NmEmpresa =@NmEmpresa")
                Prefixos = True

            Else

                Sql.AppendLine("       NmEmpresa =@NmEmpresa")

            End If

        End If

        ' An Integer compared with Nothing is compared with 0, so this tests for a nonzero
        ' movement type.
        If NoTipoMovimento <> Nothing Then

            If Not Prefixos Then

                Sql.AppendLine("       NoTipoMovimento =@NoTipoMovimento")
                Prefixos = True

            Else

                Sql.AppendLine("       ,NoTipoMovimento =@NoTipoMovimento")

            End If

        End If

        ' A Decimal compared with Nothing is compared with 0, so a zero count is treated as not
        ' supplied and the column keeps its stored value.
        If QtRegistros <> Nothing Then

            If Not Prefixos Then

                Sql.AppendLine("       QtRegistros =@QtRegistros")
                Prefixos = True

            Else

                Sql.AppendLine("       ,QtRegistros =@QtRegistros")

            End If

        End If

        ' The same default rule covers both value totals: passing 0.00 cannot be told apart from
        ' leaving the argument out.
        If VlTotalRotativo <> Nothing Then

            If Not Prefixos Then

                Sql.AppendLine("       VlTotalRotativo =@VlTotalRotativo")
                Prefixos = True

            Else

                Sql.AppendLine("       ,VlTotalRotativo =@VlTotalRotativo")

            End If

        End If

        If VlTotalParceladoSemJuros <> Nothing Then

            If Not Prefixos Then

                Sql.AppendLine("       VlTotalParceladoSemJuros =@VlTotalParceladoSemJuros")
                Prefixos = True

            Else

                Sql.AppendLine("       ,VlTotalParceladoSemJuros =@VlTotalParceladoSemJuros")

            End If

        End If

        ' Any HrFinalImportacao other than Date.MinValue writes the end time and also recomputes
        ' the file totals below. Without it, those totals stay as they were.
        If HrFinalImportacao <> Nothing Then

            If Not Prefixos Then

                Sql.AppendLine("       HrFinalImportacao =@HrFinalImportacao")
                Prefixos = True

            Else

                Sql.AppendLine("       ,HrFinalImportacao =@HrFinalImportacao")

            End If

            ' Each total is a correlated sum over the ResumoDeVendaEDI rows with this file,
            ' administrator and establishment, so it only counts summaries already written when
            ' the statement runs. IsNull gives 0 when there are none. For example, two summaries
            ' with VlBruto 150.00 and 50.00 set VlTotalBruto to 200.00. These items always come
            ' after the HrFinalImportacao item, so their leading comma always follows another
            ' item.
            Sql.AppendLine("       ,VlTotalBruto = (select isnull(sum(vlbruto),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            Sql.AppendLine("       ,VlTotalRejeitado = (select isnull(sum(vlRejeitado),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            Sql.AppendLine("       ,VlTotalDesconto = (select isnull(sum(vlDesconto),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            Sql.AppendLine("       ,VlTotalLiquido = (select isnull(sum(vlLiquido),0) from ResumoDeVendaEDI Where  IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            ' QtComprovanteVendaAcatado is filled from the summaries' QtComprovanteVendaAceito
            ' column; the source and target column names differ here.
            Sql.AppendLine("       ,QtComprovanteVendaAcatado = (select isnull(sum(QtComprovanteVendaAceito),0) from ResumoDeVendaEDI where IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
            Sql.AppendLine("       ,QtComprovanteVendaRejeitado = (select isnull(sum(QtComprovanteVendaRejeitado),0) from ResumoDeVendaEDI where IdAdministradoraCartao =@IdAdministradoraCartao And IdArquivoEDI =@IdArquivoEDI And IdAdministradoraCartao =@IdAdministradoraCartao And NoEstabelecimento = @NoEstabelecimento) ")
        End If

        ' The UPDATE picks its row by administrator and file only. NoEstabelecimento appears only
        ' inside the total subqueries above and in the delete below.
        Sql.AppendLine("Where  IdAdministradoraCartao =@IdAdministradoraCartao")
        Sql.AppendLine("       And IdArquivoEDI =@IdArquivoEDI")
        Sql.AppendLine("       And IdAdministradoraCartao =@IdAdministradoraCartao")
        ' The blank lines separate the UPDATE and the DELETE. Both travel in one string, so they
        ' run in the order written.
        Sql.AppendLine(vbCrLf)

        ' This delete runs in the same batch after the update and is limited to the file being
        ' updated. It removes this administrator's ArquivoEDI row for the file when it has no
        ' ResumoDeVendaEDI row with the same file, administrator and establishment. So this method
        ' must only be called once the file's summaries are written, or the file row just inserted
        ' is deleted with it.
        Sql.AppendLine(" delete arquivoedi ")
        Sql.AppendLine(" from arquivoedi ")
        Sql.AppendLine(" where  not exists (select 1 ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & "from ResumoDeVendaEDI  ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & "where arquivoedi.IdArquivoEDI = ResumoDeVendaEDI.IdArquivoEDI ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "and arquivoedi.IdAdministradoraCartao = ResumoDeVendaEDI.IdAdministradoraCartao ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "and arquivoedi.NoEstabelecimento = ResumoDeVendaEDI.NoEstabelecimento)  ")
        Sql.AppendLine("        and arquivoedi.IdArquivoEDI = @IdArquivoEDI ")
        Sql.AppendLine("        and arquivoedi.IdAdministradoraCartao = @IdAdministradoraCartao ")

        Return Sql.ToString()

    End Function

    Friend Shared Function _obterSQLSelectValidacoesCriticas() As String

        Dim Sql As New StringBuilder

        ' IdCritica is an identity, so every inserted row gets a new number. Because of that, the
        ' final DISTINCT does not merge any rows; repeated pairs are removed earlier, by the UNION
        ' that fills this table.
        Sql.AppendLine("declare @ListaCriticas table (IdCritica int identity, dsCritica varchar(200), nmCliente varchar(50)) ")

        ' Builds the working set for all checks: this file's summaries of types 1, 2 and 3 that
        ' declare at least one voucher (accepted plus rejected above zero), joined to the file,
        ' the administrator, the ParametroEDI row for the file's establishment and the client.
        ' Because the joins are inner joins, a summary with no matching ParametroEDI or Cliente
        ' row is left out of every check. with(nolock) reads without shared locks, so rows from an
        ' import still in progress can appear.
        Sql.AppendLine("select  a.*, dtemissao, adm.NmAdministradoraCartao, B.NmArquivo, cli.NmCliente ")
        Sql.AppendLine("into #tbm_resumo ")
        Sql.AppendLine("from resumodevendaedi a with(nolock) ")
        Sql.AppendLine("     inner join ArquivoEDI b with(nolock) on a.idarquivoedi = b.idarquivoedi ")
        Sql.AppendLine("                                          And b.idarquivoedi = @idarquivoedi ")
        Sql.AppendLine("     inner join AdministradoraCartaoEDI adm with(nolock) on adm.IdAdministradoraCartao = a.IdAdministradoraCartao ")

        Sql.AppendLine("     inner join ParametroEDI par with(nolock) on par.IdAdministradoraCartao = adm.IdAdministradoraCartao           ")
        Sql.AppendLine("                                              and par.NoEstabelecimento = b.NoEstabelecimento ")

        Sql.AppendLine("     inner join Cliente cli with(nolock) on cli.IdCliente = par.IdCliente ")


        Sql.AppendLine("     where a.NoTipoResumoVenda in (1,2,3) ")
        Sql.AppendLine("           and (a.QtComprovanteVendaAceito + a.QtComprovanteVendaRejeitado) > 0 ")
        Sql.AppendLine(vbCrLf)

        ' Check 1 finds type 1 or 2 summaries that have no ComprovanteDeVendaEDI row at all: the
        ' left join leaves IdComprovanteVenda null for them. Type 3 summaries enter #tbm_resumo,
        ' but all three checks exclude them.
        Sql.AppendLine("select 'RESUMOS DO TIPO VENDA ,RECEBIMENTO E ANTECIPACAO SEM COMPROVANTE' as DsCritica, NmAdministradoraCartao, NmArquivo, a.NoResumoDeVenda, NmCliente  ")
        Sql.AppendLine("into #tbl_critica_1 ")
        Sql.AppendLine("from #tbm_resumo a ")
        Sql.AppendLine("     left join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        Sql.AppendLine("where b.IdComprovanteVenda is null ")
        Sql.AppendLine("      AND A.NoTipoResumoVenda IN (1,2) ")
        Sql.AppendLine("order by a.dtemissao desc ")
        Sql.AppendLine(vbCrLf)

        ' Check 4 compares, for each type 1 or 2 summary that has vouchers, the summary's
        ' VlLiquido with the sum of its vouchers' VlLiquido, and reports it when the two differ by
        ' more than 5 in either direction. For example, a summary of 100.00 with vouchers
        ' totalling 106.00 differs by +6 and is reported. Vouchers totalling 104.50 differ by
        ' +4.50 and are not, and a difference of exactly 5 is not reported.
        Sql.AppendLine("select 'VALORES DIFERENTES ENTRE RESUMO (TIPO VENDA E RECEBIMENTO) E COMPROVANTE' as DsCritica ")
        Sql.AppendLine("       ,NmAdministradoraCartao ")
        Sql.AppendLine("       ,NmArquivo ")
        Sql.AppendLine("       ,NmCliente ")
        Sql.AppendLine("       ,dtemissao ")
        Sql.AppendLine("       ,a.NoResumoDeVenda ")
        Sql.AppendLine("       ,A.IdResumoDeVenda ")
        Sql.AppendLine("       ,A.VlLiquido  ")
        Sql.AppendLine("       ,SUM(B.VlLiquido) AS VlLiquidoComprovanteVenda ")
        Sql.AppendLine("       ,A.IdAdministradoraCartao ")
        Sql.AppendLine("       ,A.VlBruto ")
        Sql.AppendLine("       ,A.VlDesconto" & vbTab & vbTab & " ")
        Sql.AppendLine("       ,SUM(B.VlComprovanteVenda) AS VlComprovanteVenda ")
        Sql.AppendLine("       ,SUM(B.VlDesconto) AS VlDescontoComprovanteVenda ")
        Sql.AppendLine("into #tbl_critica_4 ")
        Sql.AppendLine("from #tbm_resumo a ")
        Sql.AppendLine("     INNER join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        Sql.AppendLine("WHERE A.NoTipoResumoVenda IN (1,2) ")
        Sql.AppendLine("GROUP BY NmAdministradoraCartao, NmArquivo, NmCliente, dtemissao, a.NoResumoDeVenda, A.IdResumoDeVenda, A.VlLiquido ,A.IdAdministradoraCartao,A.VlBruto" & vbTab & ",A.VlDesconto ")
        Sql.AppendLine("HAVING ((SUM(B.VLLIQUIDO) - A.VlLiquido < -5) or (SUM(B.VLLIQUIDO) - A.VlLiquido > 5)) ")
        Sql.AppendLine("order by dtemissao desc ")
        Sql.AppendLine(vbCrLf)

        ' Check 5 reports a summary only when its voucher count differs from accepted plus
        ' rejected and, at the same time, the sum of VlComprovanteVenda differs from its VlBruto.
        ' For example, a summary that declares 3 vouchers but has 2, whose amounts still add up to
        ' VlBruto, is not reported. The same count mismatch with a different sum is reported.
        Sql.AppendLine("select 'QTDE DIFERENTES ENTRE RESUMO (TIPO VENDA E RECEBIMENTO) E COMPROVANTE' as DsCritica ")
        Sql.AppendLine("       ,NmAdministradoraCartao ")
        Sql.AppendLine("       ,NmArquivo ")
        Sql.AppendLine("       ,dtemissao ")
        Sql.AppendLine("       ,NmCliente ")
        Sql.AppendLine("       ,a.NoResumoDeVenda ")
        Sql.AppendLine("       ,A.IdResumoDeVenda ")
        Sql.AppendLine("       ,A.IdAdministradoraCartao ")
        Sql.AppendLine("       ,(A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado) AS Qtde_comprovante_resumo ")
        Sql.AppendLine("       ,a.VlBruto")
        Sql.AppendLine("       ,COUNT(B.IdComprovanteVenda) AS Qtde_comprovante  " & vbTab & " ")
        Sql.AppendLine("into #tbl_critica_5" & vbTab & " ")
        Sql.AppendLine("from #tbm_resumo a ")
        Sql.AppendLine("     INNER join ComprovanteDeVendaEDI b with(nolock) on a.IdResumoDeVenda = b.IdResumoDeVenda ")
        Sql.AppendLine("WHERE A.NoTipoResumoVenda IN (1,2) ")
        Sql.AppendLine("GROUP BY NmAdministradoraCartao,NmArquivo, dtemissao, NmCliente ,a.NoResumoDeVenda, A.IdResumoDeVenda, A.IdAdministradoraCartao, (A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado), a.VlBruto ")

        Sql.AppendLine("HAVING (COUNT(B.IdComprovanteVenda) <> (A.QtComprovanteVendaAceito + A.QtComprovanteVendaRejeitado) ")
        Sql.AppendLine("       and sum(b.VlComprovanteVenda) <>  a.VlBruto ) ")

        Sql.AppendLine("order by dtemissao desc ")
        Sql.AppendLine(vbCrLf)

        ' Only the message text and client name are kept. UNION, unlike UNION ALL, collapses
        ' identical pairs, so a client with ten summaries failing check 4 yields one row for that
        ' message.
        Sql.AppendLine("insert into @ListaCriticas ")
        Sql.AppendLine("select dsCritica, NmCliente ")
        Sql.AppendLine("from #tbl_critica_1 ")
        Sql.AppendLine("union  ")
        Sql.AppendLine("select dsCritica, NmCliente ")
        Sql.AppendLine("from #tbl_critica_4 ")
        Sql.AppendLine("union  ")
        Sql.AppendLine("select dsCritica, NmCliente ")
        Sql.AppendLine("from #tbl_critica_5 ")
        Sql.AppendLine(vbCrLf)

        ' The temporary tables are dropped inside the batch, so the same connection can run it
        ' again without SELECT INTO failing because a table already exists.
        Sql.AppendLine("drop table #tbl_critica_1 ")
        Sql.AppendLine("drop table #tbl_critica_4 ")
        Sql.AppendLine("drop table #tbl_critica_5 ")
        Sql.AppendLine(vbCrLf)

        Sql.AppendLine("drop table #tbm_resumo ")
        Sql.AppendLine(vbCrLf)

        ' The result columns are IdCritica, dsCritica and nmCliente.
        Sql.AppendLine("select distinct * from @ListaCriticas ")

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    Friend Shared Function _obterSQLInsertComprovantesGeradosDeVendas() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO ComprovanteDeVendaEDI(                                                                                                                               ")
        Sql.AppendLine("       IdAdministradoraCartao,NoEstabelecimento,IdArquivoEDI,IdResumoDeVenda,IdComprovanteVenda, ")
        Sql.AppendLine(vbTab & "   DtComprovanteVenda,DsNumeroCartao,IdMotivoRejeicao,DsComprovanteVenda,DsAutorizacao,IdTipoCaptura, ")
        Sql.AppendLine(vbTab & "   VlComprovanteVenda,VlGorjeta,VlDesconto,VlLiquido,DsTerminal,VlComissao,IcGeradoDaVenda) ")
        Sql.AppendLine("SELECT ResumoRecebimento.IdAdministradoraCartao, ")
        Sql.AppendLine("       ResumoRecebimento.NoEstabelecimento, ")
        Sql.AppendLine(vbTab & "   ResumoRecebimento.IdArquivoEDI, ")
        Sql.AppendLine(vbTab & "   ResumoRecebimento.IdResumoDeVenda, ")
        ' New ids continue from the current highest IdComprovanteVenda, numbered by ROW_NUMBER in
        ' IdResumoDeVenda order of the receipt summaries. For example, a highest id of 500 with
        ' three copied vouchers gives 501, 502 and 503. Vouchers copied onto the same receipt
        ' summary share an IdResumoDeVenda, so their order among themselves is not fixed.
        Sql.AppendLine(vbTab & "   (SELECT Max(IdComprovanteVenda) FROM ComprovanteDeVendaEDI) + ROW_NUMBER() OVER(ORDER BY ResumoRecebimento.IdResumoDeVenda ASC) As IdComprovanteVenda,   ")
        ' Each copy is dated with the receipt summary's DtResumoVenda, not with the source
        ' voucher's date.
        Sql.AppendLine(vbTab & "   ResumoRecebimento.DtResumoVenda As DtComprovanteVenda, ")

        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.DsNumeroCartao, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.IdMotivoRejeicao, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.DsComprovanteVenda, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.DsAutorizacao, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.IdTipoCaptura, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.VlComprovanteVenda, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.VlGorjeta, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.VlDesconto, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.VlLiquido, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.DsTerminal, ")
        Sql.AppendLine(vbTab & "   ComprovanteDeVendaEDI.VlComissao, ")

        Sql.AppendLine(vbTab & "   1 As IcGeradoDaVenda ")

        Sql.AppendLine("FROM   ResumoDeVendaEDI As ResumoRecebimento ")
        ' The sales summary is matched on administrator, establishment, summary number, bank,
        ' branch and account, voucher counts, gross and net values, IdBandeira and the instalment
        ' fields. It does not have to be in the same file. If several sales summaries match, the
        ' vouchers of each one are copied, so a receipt summary can receive more than one set.
        Sql.AppendLine("       INNER JOIN ResumoDeVendaEDI As ResumoDaVenda ON ResumoDaVenda.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao ")
        Sql.AppendLine(vbTab & "              And ResumoDaVenda.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoResumoDeVenda = ResumoRecebimento.NoResumoDeVenda ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoBanco = ResumoRecebimento.NoBanco ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoAgencia = ResumoRecebimento.NoAgencia ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoConta = ResumoRecebimento.NoConta ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.QtComprovanteVendaAceito = ResumoRecebimento.QtComprovanteVendaAceito ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.QtComprovanteVendaRejeitado = ResumoRecebimento.QtComprovanteVendaRejeitado ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.VlBruto = ResumoRecebimento.VlBruto ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.VlLiquido = ResumoRecebimento.VlLiquido ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.IdBandeira = ResumoRecebimento.IdBandeira ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoParcela = ResumoRecebimento.NoParcela ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.QtParcela = ResumoRecebimento.QtParcela ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ResumoDaVenda.NoTipoResumoVenda = 1 ")

        ' The source vouchers are the ones attached to the matched sales summary, within that
        ' summary's own file.
        Sql.AppendLine(vbTab & "   INNER JOIN ComprovanteDeVendaEDI ON ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoDaVenda.IdAdministradoraCartao ")
        Sql.AppendLine(vbTab & "              And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoDaVenda.NoEstabelecimento ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoDaVenda.IdArquivoEDI ")
        Sql.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoDaVenda.IdResumoDeVenda ")
        Sql.AppendLine("WHERE  ResumoRecebimento.IdArquivoEDI = @IdArquivoEDI ")
        Sql.AppendLine("       And ResumoRecebimento.NoTipoResumoVenda = 2 ")
        ' Receipt summaries that already have any voucher under the same four keys are skipped, so
        ' running the statement a second time for the same file inserts nothing.
        Sql.AppendLine("       And Not Exists(SELECT * ")
        Sql.AppendLine(vbTab & "                  FROM   ComprovanteDeVendaEDI  ")
        Sql.AppendLine(vbTab & vbTab & "              WHERE  ComprovanteDeVendaEDI.IdAdministradoraCartao = ResumoRecebimento.IdAdministradoraCartao ")
        Sql.AppendLine(vbTab & vbTab & "                     And ComprovanteDeVendaEDI.NoEstabelecimento = ResumoRecebimento.NoEstabelecimento ")
        Sql.AppendLine(vbTab & vbTab & vbTab & "                 And ComprovanteDeVendaEDI.IdArquivoEDI = ResumoRecebimento.IdArquivoEDI ")
        Sql.AppendLine(vbTab & vbTab & vbTab & "                 And ComprovanteDeVendaEDI.IdResumoDeVenda = ResumoRecebimento.IdResumoDeVenda) ")

        Return Sql.ToString()

    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Without an aggregate, BINARY_CHECKSUM(*) returns one checksum per ArquivoEDI row, computed
    ''' over all its columns, not one value for the whole table. A change to any column of a row
    ''' usually changes that row's value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelectArquivoEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ArquivoEDI")

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    ''' <summary>
    ''' Inserts one ArquivoEDI header with every listed column supplied as a parameter, including
    ''' IdArquivoEDI itself. HrFinalImportacao is not in the list; among the statements here, only
    ''' _atualizarArquivoEDISQL writes it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsertArquivoEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO ArquivoEDI")
        Sql.AppendLine("           (DsCodigoEstabelecimento")
        Sql.AppendLine("           ,DsUsoAdministradoraCartao")
        Sql.AppendLine("           ,DtEmissao")
        Sql.AppendLine("           ,IdAdministradoraCartao")
        Sql.AppendLine("           ,IdArquivoEDI")
        Sql.AppendLine("           ,NmEmpresa")
        Sql.AppendLine("           ,NoEstabelecimento")
        Sql.AppendLine("           ,NoSequenciaArquivo")
        Sql.AppendLine("           ,NoTipoMovimento")
        Sql.AppendLine("           ,QtComprovanteVendaAcatado")
        Sql.AppendLine("           ,QtComprovanteVendaRejeitado")
        Sql.AppendLine("           ,QtRegistros")
        Sql.AppendLine("           ,VlTotalBruto")
        Sql.AppendLine("           ,VlTotalDesconto")
        Sql.AppendLine("           ,VlTotalGorjeta")
        Sql.AppendLine("           ,VlTotalLiquido")
        Sql.AppendLine("           ,VlTotalParceladoSemJuros")
        Sql.AppendLine("           ,VlTotalRejeitado")
        Sql.AppendLine("           ,VlTotalRotativo")
        Sql.AppendLine("           ,HrInicioImportacao")
        Sql.AppendLine("           ,NmArquivo)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@DsCodigoEstabelecimento")
        Sql.AppendLine("           ,@DsUsoAdministradoraCartao")
        Sql.AppendLine("           ,@DtEmissao")
        Sql.AppendLine("           ,@IdAdministradoraCartao")
        Sql.AppendLine("           ,@IdArquivoEDI")
        Sql.AppendLine("           ,@NmEmpresa")
        Sql.AppendLine("           ,@NoEstabelecimento")
        Sql.AppendLine("           ,@NoSequenciaArquivo")
        Sql.AppendLine("           ,@NoTipoMovimento")
        Sql.AppendLine("           ,@QtComprovanteVendaAcatado")
        Sql.AppendLine("           ,@QtComprovanteVendaRejeitado")
        Sql.AppendLine("           ,@QtRegistros")
        Sql.AppendLine("           ,@VlTotalBruto")
        Sql.AppendLine("           ,@VlTotalDesconto")
        Sql.AppendLine("           ,@VlTotalGorjeta")
        Sql.AppendLine("           ,@VlTotalLiquido")
        Sql.AppendLine("           ,@VlTotalParceladoSemJuros")
        Sql.AppendLine("           ,@VlTotalRejeitado")
        Sql.AppendLine("           ,@VlTotalRotativo")
        Sql.AppendLine("           ,@HrInicioImportacao")
        Sql.AppendLine("           ,@NmArquivo)")

        Return Sql.ToString()

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Sets every listed ArquivoEDI column from parameters, including the key columns IdArquivoEDI
    ''' and IdAdministradoraCartao. No WHERE clause is appended to the text here, and
    ''' HrFinalImportacao and NmArquivo are not part of the SET list.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdateArquivoEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Update ArquivoEDI")
        Sql.AppendLine("SET    DsCodigoEstabelecimento = @DsCodigoEstabelecimento")
        Sql.AppendLine("      ,DsUsoAdministradoraCartao = @DsUsoAdministradoraCartao")
        Sql.AppendLine("      ,DtEmissao = @DtEmissao")
        Sql.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        Sql.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        Sql.AppendLine("      ,NmEmpresa = @NmEmpresa")
        Sql.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        Sql.AppendLine("      ,NoSequenciaArquivo = @NoSequenciaArquivo")
        Sql.AppendLine("      ,NoTipoMovimento = @NoTipoMovimento")
        Sql.AppendLine("      ,QtComprovanteVendaAcatado = @QtComprovanteVendaAcatado")
        Sql.AppendLine("      ,QtComprovanteVendaRejeitado = @QtComprovanteVendaRejeitado")
        Sql.AppendLine("      ,QtRegistros = @QtRegistros")
        Sql.AppendLine("      ,VlTotalBruto = @VlTotalBruto")
        Sql.AppendLine("      ,VlTotalDesconto = @VlTotalDesconto")
        Sql.AppendLine("      ,VlTotalGorjeta = @VlTotalGorjeta")
        Sql.AppendLine("      ,VlTotalLiquido = @VlTotalLiquido")
        Sql.AppendLine("      ,VlTotalParceladoSemJuros = @VlTotalParceladoSemJuros")
        Sql.AppendLine("      ,VlTotalRejeitado = @VlTotalRejeitado")
        Sql.AppendLine("      ,VlTotalRotativo = @VlTotalRotativo")
        Sql.AppendLine("      ,HrInicioImportacao = @HrInicioImportacao")

        Return Sql.ToString()

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Returns the next IdResumoDeVenda as the highest value plus one, or 1 for an empty table.
    ''' Unlike the voucher, adjustment and TEF versions, it reads without a NoLock hint.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorResumoDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(Max(IdResumoDeVenda),0) + 1 ")
        Sql.AppendLine("From   ResumoDeVendaEDI")

        Return Sql.ToString()

    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Same per-row BINARY_CHECKSUM as for ArquivoEDI, read with NoLock, so rows not yet committed
    ''' are included.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelectResumoDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ResumoDeVendaEDI  With (NoLock)")

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    Friend Shared Function _consultarSQLInsertResumoDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Declare @IcDuplicado bit ")
        ' Assigning the count to a bit turns any nonzero count into 1. For example, two earlier
        ' rows with the same DsIdentificadorUnico give @IcDuplicado = 1, and none gives 0.
        Sql.AppendLine("select @IcDuplicado = count(1) from ResumoDeVendaEDI a with(nolock) where DsIdentificadorUnico = @DsIdentificadorUnico ")

        ' There are three cases. With no earlier row, the summary is inserted with IcDuplicado 0.
        ' With an earlier row and @IcVendaGeradaPeloRecebimento = 0, it is inserted with
        ' IcDuplicado 1, so the repeat is kept but marked. With an earlier row and a nonzero flag,
        ' nothing is inserted and the batch changes no rows.
        Sql.AppendLine(" if not (@IcDuplicado > 0 and @IcVendaGeradaPeloRecebimento <> 0) begin  ")
        Sql.AppendLine("INSERT INTO ResumoDeVendaEDI")
        Sql.AppendLine("           (DtCredito")
        Sql.AppendLine("           ,DtResumoVenda")
        Sql.AppendLine("           ,IdAdministradoraCartao")
        Sql.AppendLine("           ,IdArquivoEDI")
        Sql.AppendLine("           ,IdBandeira")
        Sql.AppendLine("           ,IdResumoDeVenda")
        Sql.AppendLine("           ,NoAgencia")
        Sql.AppendLine("           ,NoBanco")
        Sql.AppendLine("           ,NoConta")
        Sql.AppendLine("           ,NoEstabelecimento")
        Sql.AppendLine("           ,NoResumoDeVenda")
        Sql.AppendLine("           ,NoTipoResumoVenda")
        Sql.AppendLine("           ,QtComprovanteVendaAceito")
        Sql.AppendLine("           ,QtComprovanteVendaRejeitado")
        Sql.AppendLine("           ,VlBruto")
        Sql.AppendLine("           ,VlDesconto")
        Sql.AppendLine("           ,VlLiquido")
        Sql.AppendLine("           ,VlRejeitado")
        Sql.AppendLine("           ,DsTipoNaAdministradoraEDI")
        Sql.AppendLine("           ,DtCapturaTransacao")
        Sql.AppendLine("           ,TxComissao")
        Sql.AppendLine("           ,TxGarantia")
        Sql.AppendLine("           ,IcDuplicado")
        Sql.AppendLine("           ,NoParcela")
        Sql.AppendLine("           ,QtParcela")
        Sql.AppendLine("           ,DsIdentificadorUnico")
        Sql.AppendLine("           ,IcVendaGeradaPeloRecebimento)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@DtCredito")
        Sql.AppendLine("           ,@DtResumoVenda")
        Sql.AppendLine("           ,@IdAdministradoraCartao")
        Sql.AppendLine("           ,@IdArquivoEDI")
        Sql.AppendLine("           ,@IdBandeira")
        Sql.AppendLine("           ,@IdResumoDeVenda")
        Sql.AppendLine("           ,@NoAgencia")
        Sql.AppendLine("           ,@NoBanco")
        Sql.AppendLine("           ,@NoConta")
        Sql.AppendLine("           ,@NoEstabelecimento")
        Sql.AppendLine("           ,@NoResumoDeVenda")
        Sql.AppendLine("           ,@NoTipoResumoVenda")
        Sql.AppendLine("           ,@QtComprovanteVendaAceito")
        Sql.AppendLine("           ,@QtComprovanteVendaRejeitado")
        Sql.AppendLine("           ,@VlBruto")
        Sql.AppendLine("           ,@VlDesconto")
        Sql.AppendLine("           ,@VlLiquido")
        Sql.AppendLine("           ,@VlRejeitado")
        Sql.AppendLine("           ,@DsTipoNaAdministradoraEDI")
        Sql.AppendLine("           ,@DtCapturaTransacao")
        Sql.AppendLine("           ,@TxComissao")
        Sql.AppendLine("           ,@TxGarantia")
        ' This is the local @IcDuplicado computed above, not a value passed in.
        Sql.AppendLine("           ,@IcDuplicado")
        Sql.AppendLine("           ,@NoParcela")
        Sql.AppendLine("           ,@QtParcela")
        Sql.AppendLine("           ,@DsIdentificadorUnico")
        Sql.AppendLine("           ,@IcVendaGeradaPeloRecebimento)")

        Sql.AppendLine(" end  ")


        Return Sql.ToString()

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Sets summary columns from parameters, including IdResumoDeVenda and IdArquivoEDI.
    ''' IcDuplicado, NoParcela, QtParcela, DsIdentificadorUnico and IcVendaGeradaPeloRecebimento are
    ''' not in the list. No WHERE clause is appended here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdateResumoDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Update ResumoDeVendaEDI")
        Sql.AppendLine("SET    DtCredito = @DtCredito")
        Sql.AppendLine("      ,DtResumoVenda = @DtResumoVenda")
        Sql.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        Sql.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        Sql.AppendLine("      ,IdBandeira = @IdBandeira")
        Sql.AppendLine("      ,IdResumoDeVenda = @IdResumoDeVenda")
        Sql.AppendLine("      ,NoAgencia = @NoAgencia")
        Sql.AppendLine("      ,NoBanco = @NoBanco")
        Sql.AppendLine("      ,NoConta = @NoConta")
        Sql.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        Sql.AppendLine("      ,NoResumoDeVenda = @NoResumoDeVenda")
        Sql.AppendLine("      ,NoTipoResumoVenda = @NoTipoResumoVenda")
        Sql.AppendLine("      ,QtComprovanteVendaAceito = @QtComprovanteVendaAceito")
        Sql.AppendLine("      ,QtComprovanteVendaRejeitado = @QtComprovanteVendaRejeitado")
        Sql.AppendLine("      ,VlBruto = @VlBruto")
        Sql.AppendLine("      ,VlDesconto = @VlDesconto")
        Sql.AppendLine("      ,VlLiquido = @VlLiquido")
        Sql.AppendLine("      ,VlRejeitado = @VlRejeitado")
        Sql.AppendLine("      ,DsTipoNaAdministradoraEDI = @DsTipoNaAdministradoraEDI")
        Sql.AppendLine("      ,DtCapturaTransacao = @DtCapturaTransacao")
        Sql.AppendLine("      ,TxComissao = @TxComissao")
        Sql.AppendLine("      ,TxGarantia = @TxGarantia")

        Return Sql.ToString()

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Returns the next IdComprovanteVenda as the highest value plus one, or 1 when the table is
    ''' empty. It reads with NoLock, so uncommitted inserts also count toward the maximum.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorComprovanteDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(Max(IdComprovanteVenda),0) + 1 ")
        Sql.AppendLine("From   ComprovanteDeVendaEDI  With (NoLock)")

        Return Sql.ToString()

    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Per-row BINARY_CHECKSUM over every column of ComprovanteDeVendaEDI, read with NoLock.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelectComprovanteDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ComprovanteDeVendaEDI  With (NoLock)")

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    ''' <summary>
    ''' Inserts one voucher with an explicit IdComprovanteVenda. IcGeradoDaVenda comes in as a
    ''' parameter and DtCredito is written, while VlGorjeta and VlComissao, which the
    ''' generated-voucher insert copies, are not set here.
    ''' </summary>
    Friend Shared Function _consultarSQLInsertComprovanteDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO ComprovanteDeVendaEDI")
        Sql.AppendLine("           (DsAutorizacao")
        Sql.AppendLine("           ,DsComprovanteVenda")
        Sql.AppendLine("           ,DsNumeroCartao")
        Sql.AppendLine("           ,DsTerminal")
        Sql.AppendLine("           ,DtComprovanteVenda")
        Sql.AppendLine("           ,IdAdministradoraCartao")
        Sql.AppendLine("           ,IdArquivoEDI")
        Sql.AppendLine("           ,IdComprovanteVenda")
        Sql.AppendLine("           ,IdMotivoRejeicao")
        Sql.AppendLine("           ,IdResumoDeVenda")
        Sql.AppendLine("           ,IdTipoCaptura")
        Sql.AppendLine("           ,NoEstabelecimento")
        Sql.AppendLine("           ,VlComprovanteVenda")
        Sql.AppendLine("           ,VlDesconto")
        Sql.AppendLine("           ,VlLiquido")
        Sql.AppendLine("           ,IcGeradoDaVenda")
        Sql.AppendLine("           ,DtCredito)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@DsAutorizacao")
        Sql.AppendLine("           ,@DsComprovanteVenda")
        Sql.AppendLine("           ,@DsNumeroCartao")
        Sql.AppendLine("           ,@DsTerminal")
        Sql.AppendLine("           ,@DtComprovanteVenda")
        Sql.AppendLine("           ,@IdAdministradoraCartao")
        Sql.AppendLine("           ,@IdArquivoEDI")
        Sql.AppendLine("           ,@IdComprovanteVenda")
        Sql.AppendLine("           ,@IdMotivoRejeicao")
        Sql.AppendLine("           ,@IdResumoDeVenda")
        Sql.AppendLine("           ,@IdTipoCaptura")
        Sql.AppendLine("           ,@NoEstabelecimento")
        Sql.AppendLine("           ,@VlComprovanteVenda")
        Sql.AppendLine("           ,@VlDesconto")
        Sql.AppendLine("           ,@VlLiquido")
        Sql.AppendLine("           ,@IcGeradoDaVenda")
        Sql.AppendLine("           ,@DtCredito)")

        Return Sql.ToString()

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Sets the listed voucher columns from parameters, key columns included. DtCredito is not
    ''' among them, and no WHERE clause is appended here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdateComprovanteDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Update ComprovanteDeVendaEDI")
        Sql.AppendLine("SET    DsAutorizacao = @DsAutorizacao")
        Sql.AppendLine("      ,DsComprovanteVenda = @DsComprovanteVenda")
        Sql.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        Sql.AppendLine("      ,DsTerminal = @DsTerminal")
        Sql.AppendLine("      ,DtComprovanteVenda = @DtComprovanteVenda")
        Sql.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        Sql.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        Sql.AppendLine("      ,IdComprovanteVenda = @IdComprovanteVenda")
        Sql.AppendLine("      ,IdMotivoRejeicao = @IdMotivoRejeicao")
        Sql.AppendLine("      ,IdResumoDeVenda = @IdResumoDeVenda")
        Sql.AppendLine("      ,IdTipoCaptura = @IdTipoCaptura")
        Sql.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        Sql.AppendLine("      ,VlComprovanteVenda = @VlComprovanteVenda")
        Sql.AppendLine("      ,VlDesconto = @VlDesconto")
        Sql.AppendLine("      ,VlLiquido = @VlLiquido")
        Sql.AppendLine("      ,IcGeradoDaVenda = @IcGeradoDaVenda")

        Return Sql.ToString()

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' No WHERE clause is appended to this DELETE here.
    ''' </summary>
    Friend Shared Function _consultarSQLDeleteComprovanteDeVendaEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   ComprovanteDeVendaEDI")

        Return Sql.ToString()

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Returns the next IdAjusteEDI as the highest value plus one, or 1 when AjusteEDI is empty,
    ''' read with NoLock.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorAjusteEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(Max(IdAjusteEDI),0) + 1 ")
        Sql.AppendLine("From   AjusteEDI With (NoLock)")

        Return Sql.ToString()

    End Function

#End Region

#Region "CheckSum"

    Friend Shared Function _obterNoCheckSumSQLSelectAjusteEDI(ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   AjusteEDI With (NoLock)")

        ' Prefixos starts as False, the Boolean default, so the first filter written opens the
        ' WHERE and each later one begins with And.
        Dim Prefixos As Boolean

        If IdAdministradoraCartao <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.IdAdministradoraCartao=@IdAdministradoraCartao")

        End If

        If IdAjusteEDI <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.IdAjusteEDI=@IdAjusteEDI")

        End If

        If IdArquivoEDI <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.IdArquivoEDI=@IdArquivoEDI")

        End If

        If IdResumoDeVenda <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.IdResumoDeVenda=@IdResumoDeVenda")

        End If

        If IdTipoAjusteEDI <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.IdTipoAjusteEDI=@IdTipoAjusteEDI")

        End If

        If NoEstabelecimento <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("AjusteEDI.NoEstabelecimento=@NoEstabelecimento")

        End If

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    ''' <summary>
    ''' Inserts one adjustment with all six identifying columns (administrator, adjustment, file,
    ''' summary, adjustment type, establishment) supplied as parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsertAjusteEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO AjusteEDI")
        Sql.AppendLine("           (IdAdministradoraCartao")
        Sql.AppendLine("           ,IdAjusteEDI")
        Sql.AppendLine("           ,IdArquivoEDI")
        Sql.AppendLine("           ,IdResumoDeVenda")
        Sql.AppendLine("           ,IdTipoAjusteEDI")
        Sql.AppendLine("           ,NoEstabelecimento")
        Sql.AppendLine("           ,DsComprovanteVendaOriginal")
        Sql.AppendLine("           ,DsNumeroCartao")
        Sql.AppendLine("           ,DsNumeroDocumento")
        Sql.AppendLine("           ,DsTerminal")
        Sql.AppendLine("           ,DtPagamentoOriginal")
        Sql.AppendLine("           ,DtSolicitacaoCancelamento")
        Sql.AppendLine("           ,DtTransacaoOriginal")
        Sql.AppendLine("           ,NoResumoDeVendaOriginal")
        Sql.AppendLine("           ,NoTipoAjusteEDI")
        Sql.AppendLine("           ,VlAjusteEDI)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@IdAdministradoraCartao")
        Sql.AppendLine("           ,@IdAjusteEDI")
        Sql.AppendLine("           ,@IdArquivoEDI")
        Sql.AppendLine("           ,@IdResumoDeVenda")
        Sql.AppendLine("           ,@IdTipoAjusteEDI")
        Sql.AppendLine("           ,@NoEstabelecimento")
        Sql.AppendLine("           ,@DsComprovanteVendaOriginal")
        Sql.AppendLine("           ,@DsNumeroCartao")
        Sql.AppendLine("           ,@DsNumeroDocumento")
        Sql.AppendLine("           ,@DsTerminal")
        Sql.AppendLine("           ,@DtPagamentoOriginal")
        Sql.AppendLine("           ,@DtSolicitacaoCancelamento")
        Sql.AppendLine("           ,@DtTransacaoOriginal")
        Sql.AppendLine("           ,@NoResumoDeVendaOriginal")
        Sql.AppendLine("           ,@NoTipoAjusteEDI")
        Sql.AppendLine("           ,@VlAjusteEDI)")

        Return Sql.ToString()

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Changes only the descriptive columns. The six identifying columns appear only in the WHERE,
    ''' so this statement never changes a row's identity and touches only rows that match all six
    ''' values.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdateAjusteEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Update AjusteEDI")
        Sql.AppendLine("SET    DsComprovanteVendaOriginal = @DsComprovanteVendaOriginal")
        Sql.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        Sql.AppendLine("      ,DsNumeroDocumento = @DsNumeroDocumento")
        Sql.AppendLine("      ,DsTerminal = @DsTerminal")
        Sql.AppendLine("      ,DtPagamentoOriginal = @DtPagamentoOriginal")
        Sql.AppendLine("      ,DtSolicitacaoCancelamento = @DtSolicitacaoCancelamento")
        Sql.AppendLine("      ,DtTransacaoOriginal = @DtTransacaoOriginal")
        Sql.AppendLine("      ,NoResumoDeVendaOriginal = @NoResumoDeVendaOriginal")
        Sql.AppendLine("      ,NoTipoAjusteEDI = @NoTipoAjusteEDI")
        Sql.AppendLine("      ,VlAjusteEDI = @VlAjusteEDI")
        Sql.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        Sql.AppendLine("       And IdAjusteEDI = @IdAjusteEDI")
        Sql.AppendLine("       And IdArquivoEDI = @IdArquivoEDI")
        Sql.AppendLine("       And IdResumoDeVenda = @IdResumoDeVenda")
        Sql.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        Sql.AppendLine("       And NoEstabelecimento = @NoEstabelecimento")

        Return Sql.ToString()

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Deletes only rows that match all six identifying values; a mismatch in any one of them
    ''' deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDeleteAjusteEDI() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   AjusteEDI")
        Sql.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        Sql.AppendLine("       And IdAjusteEDI = @IdAjusteEDI")
        Sql.AppendLine("       And IdArquivoEDI = @IdArquivoEDI")
        Sql.AppendLine("       And IdResumoDeVenda = @IdResumoDeVenda")
        Sql.AppendLine("       And IdTipoAjusteEDI = @IdTipoAjusteEDI")
        Sql.AppendLine("       And NoEstabelecimento = @NoEstabelecimento")

        Return Sql.ToString()

    End Function

#End Region

#Region "SELECT"

    ''' <summary>
    ''' Returns the next IdExtratoTef as the highest value plus one, or 1 when ExtratoTEF is empty,
    ''' read with NoLock.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificadorExtratoTEF() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(Max(IdExtratoTef),0) + 1 ")
        Sql.AppendLine("From   ExtratoTEF With (NoLock)")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Looks up TEF extract rows by transaction date, store and TEF-house transaction number, and
    ''' returns their IdExtratoTef. No row comes back when nothing matches, and IsNull maps a stored
    ''' NULL id to 0. If several rows share those three values, the id of each is returned.
    ''' </summary>
    Friend Shared Function _verificaSeRegistroExisteSQL() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select IsNull(IdExtratoTef,0) As IdExtratoTef")
        Sql.AppendLine("From   ExtratoTEF With (NoLock)")
        Sql.AppendLine("Where  DtTransacao = @DtTransacao")
        Sql.AppendLine("       And DsLoja = @DsLoja")
        Sql.AppendLine("       And NoTransacaoTefHouse = @NoTransacaoTefHouse")

        Return Sql.ToString()

    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Per-row checksum for ExtratoTEF. A nonzero IdExtratoTef limits it to that row; a value of 0
    ''' adds no WHERE, so it covers the whole table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelectExtratoTEF(ByRef IdExtratoTef As Int32) As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   ExtratoTEF With (NoLock)")

        Dim Prefixos As Boolean

        If IdExtratoTef <> 0 Then

            If Not Prefixos Then

                Sql.AppendLine("WHERE    ")
                Prefixos = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ExtratoTEF.IdExtratoTef=@IdExtratoTef")

        End If

        Return Sql.ToString()

    End Function

#End Region

#Region "INSERT"

    ''' <summary>
    ''' Inserts one TEF extract row, with IdExtratoTef and IcDuplicado supplied as parameters. The
    ''' statement does no duplicate check of its own; _verificaSeRegistroExisteSQL provides the
    ''' lookup on date, store and TEF-house transaction number.
    ''' </summary>
    Friend Shared Function _consultarSQLInsertExtratoTEF() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO ExtratoTEF")
        Sql.AppendLine("           (IdExtratoTef")
        Sql.AppendLine("           ,IdTefHouse")
        Sql.AppendLine("           ,DtTransacao")
        Sql.AppendLine("           ,DsLoja")
        Sql.AppendLine("           ,DsNumeroCartao")
        Sql.AppendLine("           ,DsPDV")
        Sql.AppendLine("           ,NoTransacaoTefHouse")
        Sql.AppendLine("           ,NoTransacaoAdquirente")
        Sql.AppendLine("           ,VlTransacao")
        Sql.AppendLine("           ,VlSaque")
        Sql.AppendLine("           ,NmRede")
        Sql.AppendLine("           ,DsTipoProduto")
        Sql.AppendLine("           ,DsAutorizacao")
        Sql.AppendLine("           ,NoEstabelecimento")
        Sql.AppendLine("           ,DsModoEntrada")
        Sql.AppendLine("           ,DtDocumentoFiscal")
        Sql.AppendLine("           ,NmBandeira")
        Sql.AppendLine("           ,DsTipoCartao")
        Sql.AppendLine("           ,NoParcela")
        Sql.AppendLine("           ,DsEstadoTransacao")
        Sql.AppendLine("           ,NoDocumentoFiscal")
        Sql.AppendLine("           ,IcDuplicado)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@IdExtratoTef")
        Sql.AppendLine("           ,@IdTefHouse")
        Sql.AppendLine("           ,@DtTransacao")
        Sql.AppendLine("           ,@DsLoja")
        Sql.AppendLine("           ,@DsNumeroCartao")
        Sql.AppendLine("           ,@DsPDV")
        Sql.AppendLine("           ,@NoTransacaoTefHouse")
        Sql.AppendLine("           ,@NoTransacaoAdquirente")
        Sql.AppendLine("           ,@VlTransacao")
        Sql.AppendLine("           ,@VlSaque")
        Sql.AppendLine("           ,@NmRede")
        Sql.AppendLine("           ,@DsTipoProduto")
        Sql.AppendLine("           ,@DsAutorizacao")
        Sql.AppendLine("           ,@NoEstabelecimento")
        Sql.AppendLine("           ,@DsModoEntrada")
        Sql.AppendLine("           ,@DtDocumentoFiscal")
        Sql.AppendLine("           ,@NmBandeira")
        Sql.AppendLine("           ,@DsTipoCartao")
        Sql.AppendLine("           ,@NoParcela")
        Sql.AppendLine("           ,@DsEstadoTransacao")
        Sql.AppendLine("           ,@NoDocumentoFiscal")
        Sql.AppendLine("           ,@IcDuplicado)")

        Return Sql.ToString()

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Rewrites every other column of the row picked by IdExtratoTef; the key itself is not in the
    ''' SET list, so it never changes.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdateExtratoTEF() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("UPDATE ExtratoTEF")
        Sql.AppendLine("Set    IdTefHouse = @IdTefHouse")
        Sql.AppendLine("      ,DtTransacao = @DtTransacao")
        Sql.AppendLine("      ,DsLoja = @DsLoja")
        Sql.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        Sql.AppendLine("      ,DsPDV = @DsPDV")
        Sql.AppendLine("      ,NoTransacaoTefHouse = @NoTransacaoTefHouse")
        Sql.AppendLine("      ,NoTransacaoAdquirente = @NoTransacaoAdquirente")
        Sql.AppendLine("      ,VlTransacao = @VlTransacao")
        Sql.AppendLine("      ,VlSaque = @VlSaque")
        Sql.AppendLine("      ,NmRede = @NmRede")
        Sql.AppendLine("      ,DsTipoProduto = @DsTipoProduto")
        Sql.AppendLine("      ,DsAutorizacao = @DsAutorizacao")
        Sql.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        Sql.AppendLine("      ,DsModoEntrada = @DsModoEntrada")
        Sql.AppendLine("      ,DtDocumentoFiscal = @DtDocumentoFiscal")
        Sql.AppendLine("      ,NmBandeira = @NmBandeira")
        Sql.AppendLine("      ,DsTipoCartao = @DsTipoCartao")
        Sql.AppendLine("      ,NoParcela = @NoParcela")
        Sql.AppendLine("      ,DsEstadoTransacao = @DsEstadoTransacao")
        Sql.AppendLine("      ,NoDocumentoFiscal = @NoDocumentoFiscal")
        Sql.AppendLine("      ,IcDuplicado = @IcDuplicado")
        Sql.AppendLine("WHERE  IdExtratoTef = @IdExtratoTef")

        Return Sql.ToString()

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Removes the ExtratoTEF rows whose IdExtratoTEF equals the parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLDeleteExtratoTEF() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   ExtratoTEF")
        Sql.AppendLine("WHERE  IdExtratoTEF = @IdExtratoTEF")

        Return Sql.ToString()

    End Function

#End Region

End Class
