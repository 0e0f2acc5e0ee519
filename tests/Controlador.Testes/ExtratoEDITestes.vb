' Tests the card EDI import for one card administrator, following two paths. In the first,
' ArquivoEDIBP saves each file row by row, closes it and pairs the receipts with the sales. In the
' second, ExtratoEDIBP gathers a whole file in memory, splits it into instalments and saves it.
' Before the main files are saved, each test writes a bare header for a second administrator and
' then checks that this header is still there. Resumo gives both summaries the same matching
' fields, and Parcela reads the instalment straight from the table. The constructor calls the
' fixture's Preparar before every test.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

''' <summary>
''' A card network's EDI files as the importer hands them over: a receipt file (summaries of type 2)
''' read before the sale file (type 1) whose summary is paid in two instalments, with three sale slips
''' and an adjustment. Each test keeps to its own card administrator (IdAdministradoraCartao).
''' </summary>
<Collection("Controlador")>
Public Class ExtratoEDITestes

    Private ReadOnly _banco As ControladorBancoFixture

    ''' <summary>
    ''' xUnit makes a new instance for each test, so Preparar runs before every fact on the fixture
    ''' shared by the "Controlador" collection.
    ''' </summary>
    Public Sub New(ByVal Banco As ControladorBancoFixture)
        _banco = Banco
        _banco.Preparar()
    End Sub

    ''' <summary>The summary's fields that tie a receipt to its sale.</summary>
    Private Shared Sub Resumo(ByVal o As Object, ByVal NoTipoResumoVenda As Integer)
        ' The parameter is late bound because it receives both ResumoDeVendaEDIBO and
        ' ExtratoEDIBOResumoEDIBO, which share these members. The two calls in each test differ
        ' only in NoTipoResumoVenda, so everything else that ties a receipt to its sale is equal.
        o.NoTipoResumoVenda = NoTipoResumoVenda : o.NoResumoDeVenda = 567 : o.NoBanco = 1 : o.NoAgencia = 2 : o.NoConta = 3
        o.IdBandeira = 1 : o.QtComprovanteVendaAceito = 3 : o.DtResumoVenda = #3/2/2024#
    End Sub

    ''' <summary>The summaries' list leaves the instalment out: "n/q" from the row.</summary>
    Private Function Parcela(ByVal IdResumoDeVenda As Integer) As String
        ' Builds "NoParcela/QtParcela" in SQL, so a row with NoParcela 2 and QtParcela 2 reads
        ' back as "2/2".
        Return _banco.Consultar("SELECT CAST(NoParcela AS varchar(3)) + '/' + CAST(QtParcela AS varchar(3)) FROM ResumoDeVendaEDI WHERE IdResumoDeVenda = " & IdResumoDeVenda)
    End Function

    ''' <summary>
    ''' Another administrator's import under way: its file header is written, its summaries not yet.
    ''' </summary>
    Private Shared Function ArquivoSemResumos(ByVal IdAdministradoraCartao As Integer) As Integer
        Dim BP As New ArquivoEDIBP(ControladorBancoFixture.Usuario())
        Dim Arquivo As ArquivoEDIBO = BP.Novo()
        ' Establishment 4321 and the caller's administrator keep this header apart from the 1234
        ' files under test.
        Arquivo.IdAdministradoraCartao = IdAdministradoraCartao : Arquivo.NoEstabelecimento = 4321 : Arquivo.NoAquivoEDI = 1 : Arquivo.DtEmissao = #3/2/2024#
        ' Incluir returns the new IdArquivoEDI, which the test later compares with what Consultar
        ' finds for this administrator.
        Return BP.Incluir(Arquivo)
    End Function

    <Fact>
    Public Sub ArquivoEDIComParcelasEGuardadoListadoAssociadoEExcluido()
        Const Adm As Integer = 30
        Dim BP As New ArquivoEDIBP(ControladorBancoFixture.Usuario())
        Dim Ids As New List(Of Integer)
        ' The foreign header is written before any file of administrator 30 is saved or closed.
        Dim IdOutroArquivo As Integer = ArquivoSemResumos(7030)
        ' Type 2 goes first, so the receipt file is stored before the sale it will be paired with.
        For Each Tipo As Integer In {2, 1}
            Dim Arquivo As ArquivoEDIBO = BP.Novo()
            ' NoAquivoEDI takes the type, so the two files of the same establishment get different
            ' numbers.
            Arquivo.IdAdministradoraCartao = Adm : Arquivo.NoEstabelecimento = 1234 : Arquivo.NoAquivoEDI = Tipo : Arquivo.DtEmissao = #3/2/2024#
            Dim R As ResumoDeVendaEDIBO = New ResumoDeVendaEDIBP(ControladorBancoFixture.Usuario()).Novo()
            Resumo(R, Tipo)
            Dim Parcelas As New List(Of ParcelaComprovanteDeVendaEDIBO)
            For No As Integer = 1 To 2
                Dim P As ParcelaComprovanteDeVendaEDIBO = New ParcelaComprovanteDeVendaEDIBP(ControladorBancoFixture.Usuario()).Novo()
                ' Each instalment's values balance: 145.50 net + 4.50 discount = 150.00. The
                ' credit dates are one month apart.
                P.NoParcela = No : P.VlParcela = 150 : P.VlLiquido = 145.5D : P.VlDesconto = 4.5D : P.DtCreditoParcela = #4/2/2024#.AddMonths(No - 1)
                Parcelas.Add(P)
            Next
            Dim Vendas As New List(Of ComprovanteDeVendaEDIBO)
            Dim Ajustes As New List(Of AjusteEDIBO)
            ' Only the sale file carries slips and an adjustment; the receipt file is saved with
            ' empty lists.
            If Tipo = 1 Then
                For Each Ds As String In {"CV1", "CV2", "CV3"}
                    Dim C As ComprovanteDeVendaEDIBO = New ComprovanteDeVendaEDIBP(ControladorBancoFixture.Usuario()).Novo()
                    C.DsComprovanteVenda = Ds : C.DtComprovanteVenda = #3/2/2024#
                    Vendas.Add(C)
                Next
                Dim A As AjusteEDIBO = New AjusteEDIBP(ControladorBancoFixture.Usuario()).Novo()
                A.DsNumeroDocumento = "AJ1" : A.VlAjusteEDI = -10
                Ajustes.Add(A)
            End If
            ' Ids collects the files in saving order, so Ids(0) is the receipt file and Ids(1) is
            ' the sale file.
            Ids.Add(BP.SalvarRegistrosEDI(Arquivo, R, Vendas, Parcelas, Ajustes))
            BP.AtualizarArquivoEDI(Arquivo, HrFinalImportacao:=Date.Now)
        Next
        ' The pairing runs only after both files are saved and closed.
        BP.AssociarRecebimentoAVenda()
        ' Closing a file leaves the other administrator's header alone.
        Assert.Equal(IdOutroArquivo, Assert.Single(BP.Consultar(IdAdministradoraCartao:=7030)).IdArquivoEDI)

        Dim Resumos = New ResumoDeVendaEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=Adm)
        Dim Comprovantes = New ComprovanteDeVendaEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=Adm)
        ' Each string is type, instalment and slip count. The expected rows show two instalment
        ' rows per summary, each with three slips, including the type 2 rows even though that file
        ' was saved with no slips.
        Assert.Equal({"1 1/2 3", "1 2/2 3", "2 1/2 3", "2 2/2 3"}, Resumos.Select(Function(r) r.NoTipoResumoVenda & " " & Parcela(r.IdResumoDeVenda) & " " &
            Comprovantes.Where(Function(c) c.IdResumoDeVenda = r.IdResumoDeVenda).Count).OrderBy(Function(s) s))
        ' 2 types × 2 instalments × 3 slips gives 12 distinct slip ids, so no two summary rows
        ' share a slip row.
        Assert.Equal(12, Comprovantes.Select(Function(c) c.IdComprovanteVenda).Distinct().Count())
        ' The one adjustment given for the sale file comes back as two rows.
        Assert.Equal(2, New AjusteEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=Adm, IdArquivoEDI:=Ids(1)).Count)
        ' The comparison is with Ids in saving order, so it holds only if each save gets a larger
        ' id.
        Assert.Equal(Ids, BP.Consultar(IdAdministradoraCartao:=Adm).Select(Function(a) a.IdArquivoEDI).OrderBy(Function(i) i))

        For Each Id As Integer In Ids
            BP.ExcluirArquivosEDI(Adm, 1234, Id)
        Next
        ' The table counts below confirm that deleting the files also removed their summaries,
        ' slips and adjustments.
        Assert.Empty(BP.Consultar(IdAdministradoraCartao:=Adm))
        Assert.Equal(0, _banco.Consultar("SELECT COUNT(*) FROM ResumoDeVendaEDI WHERE IdAdministradoraCartao = " & Adm))
        Assert.Equal(0, _banco.Consultar("SELECT (SELECT COUNT(*) FROM ComprovanteDeVendaEDI WHERE IdAdministradoraCartao = " & Adm & ") + (SELECT COUNT(*) FROM AjusteEDI WHERE IdAdministradoraCartao = " & Adm & ")"))
    End Sub

    <Fact>
    Public Sub ExtratoEDIComParcelasEGuardadoComCadaParcelaEAssociado()
        Const Adm As Integer = 31
        Dim BP As New ExtratoEDIBP(ControladorBancoFixture.Usuario())
        Dim IdOutroArquivo As Integer = ArquivoSemResumos(7031)
        For Each Tipo As Integer In {2, 1}
            ' Unlike the first test, nothing is written until SalvarExtratoEDI; the header,
            ' summary, slips, adjustment and instalments are gathered on Arquivo first.
            Dim Arquivo As New ExtratoEDIBOArquivoEDIBO With {.IdAdministradoraCartao = Adm, .NoEstabelecimento = 1234, .DtEmissao = #3/2/2024#}
            Dim R As New ExtratoEDIBOResumoEDIBO With {.IdAdministradoraCartao = Adm, .NoEstabelecimento = 1234, .VlBruto = 300, .VlRejeitado = 10}
            Resumo(R, Tipo)
            Arquivo.AdicionaResumo(R)
            If Tipo = 1 Then
                For Each Ds As String In {"CV1", "CV2", "CV3"}
                    Arquivo.AdicionaComprovante(New ExtratoEDIBOComprovanteEDIBO With {.DsComprovanteVenda = Ds, .DtComprovanteVenda = #3/2/2024#})
                Next
                Arquivo.AdicionaAjuste(New ExtratoEDIBOAjusteEDIBO With {.DsNumeroDocumento = "AJ1", .VlAjusteEDI = -10})
            End If
            For No As Integer = 1 To 2
                ' VlParcela is 180 − 20 × No: instalment 1 is 160 and instalment 2 is 140, which
                ' add up to the summary's VlBruto of 300.
                Arquivo.AdicionaParcela(New ExtratoEDIBOParcelaEDIBO With {.NoParcela = No, .VlParcela = 180 - 20 * No, .VlLiquido = 145.5D, .VlDesconto = 4.5D, .DtCreditoParcela = #4/2/2024#.AddMonths(No - 1)})
            Next
            ' ProcessarParcelamentos runs on the in-memory file before it is saved.
            BP.ProcessarParcelamentos(Arquivo)
            BP.SalvarExtratoEDI(Arquivo)
        Next
        BP.AssociarRecebimentoAVenda()
        ' Saving a file leaves the other administrator's header alone.
        Assert.Equal(IdOutroArquivo, Assert.Single(New ArquivoEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=7031)).IdArquivoEDI)

        Dim Comprovantes = New ComprovanteDeVendaEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=Adm)
        Dim Resumos = New ResumoDeVendaEDIBP(ControladorBancoFixture.Usuario()).Consultar(IdAdministradoraCartao:=Adm)
        ' Vendas is ordered by "1/2" then "2/2", so the first element is instalment 1.
        Assert.Equal({"1 1/2 3", "1 2/2 3", "2 1/2 3", "2 2/2 3"}, Resumos.Select(
            Function(r) r.NoTipoResumoVenda & " " & Parcela(r.IdResumoDeVenda) & " " & Comprovantes.Where(Function(c) c.IdResumoDeVenda = r.IdResumoDeVenda).Count).OrderBy(Function(s) s))
        ' Each instalment's slips add up to it (the cut cents go to its first slip) and the
        ' 10,00 rejected is split over the two instalments.
        Dim Vendas = Resumos.Where(Function(r) r.NoTipoResumoVenda = 1).OrderBy(Function(r) Parcela(r.IdResumoDeVenda))
        ' 160 / 3 cut to cents is 53.33 each; the first slip takes the missing cent and gets
        ' 53.34. For 140 it is 46.66 each, with the first slip at 46.68.
        Assert.Equal({160D, 140D}, Vendas.Select(Function(r) Comprovantes.Where(Function(c) c.IdResumoDeVenda = r.IdResumoDeVenda).Sum(Function(c) c.VlComprovanteVenda)))
        ' The summary row of each instalment stores that instalment's value, not the file's 300.
        Assert.Equal({160D, 140D}, Vendas.Select(Function(r) r.VlBruto))
        Assert.Equal({5D, 5D}, Vendas.Select(Function(r) r.VlRejeitado))
    End Sub

    ''' <summary>
    ''' A header stored with a revolving total in cents, then given its company name before its
    ''' summaries: it stays, with its cents.
    ''' </summary>
    <Fact>
    Public Sub CabecalhoComNomeDaEmpresaAntesDosResumosFicaComOsCentavos()
        Dim BP As New ArquivoEDIBP(ControladorBancoFixture.Usuario())
        Dim Arquivo As ArquivoEDIBO = BP.Novo()
        Arquivo.IdAdministradoraCartao = 6101 : Arquivo.NoEstabelecimento = 6101 : Arquivo.NoAquivoEDI = 1 : Arquivo.DtEmissao = #3/2/2024# : Arquivo.VlTotalRotativo = 12.34D
        BP.Incluir(Arquivo)
        ' Only NmEmpresa is passed, and no summary exists yet.
        BP.AtualizarArquivoEDI(Arquivo, NmEmpresa:="POSTO 61")
        Dim Lido As ArquivoEDIBO = Assert.Single(BP.Consultar(IdAdministradoraCartao:=6101))
        ' Formatted with "0.##" in the invariant culture, a stored 12.34 prints as "12.34"; a
        ' total stored without its cents would print "12".
        Assert.Equal("POSTO 61 12.34", Lido.NmEmpresa & " " & Lido.VlTotalRotativo.ToString("0.##", Globalization.CultureInfo.InvariantCulture))
    End Sub

End Class
