' Emits a supplier's NF-e to the test SEFAZ server and then checks that the distribution pull
' stores that note's summary with its total. The one fact first registers a certificate and this
' machine's Computador row, loads the company and certificate into Contexto, and sends the note
' that NotaDoFornecedor builds. It then runs ManifestacaoNFeBP and looks the summary up by the
' note's key. The constructor sets the database type before any Contexto or BP call, and the
' Finally block puts the machine row and the thread culture back.
Imports System.Configuration
Imports System.Globalization
Imports System.Threading
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports Xunit

''' <summary>
''' Classes in the same xUnit collection run one after another and share one BancoFixture, so rows
''' left by one test are visible to the next.
''' </summary>
<Collection("Banco")>
Public Class ManifestacaoNFeTestes

    Private ReadOnly Banco As BancoFixture

    ''' <summary>
    ''' xUnit passes the collection's shared fixture; a new instance is made for each test, so this
    ''' setup runs before every fact.
    ''' </summary>
    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Contexto.NoTipoBD = Enumerador.TipoBD.SqlServer
    End Sub

    ''' <summary>
    ''' Under pt-BR, once an NF-e has been built in the process (a supplier's note 3101 of
    ''' 3,100 L at 6.25 = 19,375.00 to the station, sent to the SEFAZ stand-in), the distribution
    ''' (ManifestacaoNFeBP.DFeSefaz) keeps the summary it hands the station with the note's total.
    ''' The certificate is this machine's (Computador), a row the class takes out again.
    ''' </summary>
    <Fact>
    Public Sub DistribuicaoAposEmitirNFeGuardaOTotalDaNota()
        ' The culture belongs to the thread, which other tests reuse, so it is saved here and
        ' restored in Finally.
        Dim Cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
        ' The serial of drive C is stored in the Computador row and passed upper-cased to
        ' ObterCertificadoBO, so both sides see the same value.
        Dim Serie As String = Computador.ObterNumeroDoSerieHd("C")
        ' This shared FROM clause lets the delete before the inserts and the delete in Finally
        ' target exactly this machine's row.
        Dim DoComputador As String = " FROM Computador WHERE Cd_PessoaUsuaria = 1 AND Nm_Computador = '" & My.Computer.Name & "'"
        ' The test server listens on the port of the configured wsNFeDFe address, so the
        ' distribution call reaches it. Both objects are disposed after the Finally block has run.
        Using Sefaz As New SefazDeTeste(New Uri(ConfigurationManager.AppSettings("wsNFeDFe")).Port), Cert As New CertificadoDeTeste()
            Try
                ' Clears any row for this machine left by an earlier run, so the insert below
                ' starts clean.
                Banco.Executar("DELETE" & DoComputador)
                Banco.Executar("INSERT INTO Certificado (Cd_PessoaUsuaria, Ds_Certificado) VALUES (1, '" & Cert.SerialNumber & "')")
                Banco.Executar("INSERT INTO Computador (Cd_PessoaUsuaria, Nm_Computador, Ds_Serie, Ds_Certificado, No_VersaoTLS) VALUES (1, '" & My.Computer.Name & "', '" & Serie & "', '" & Cert.SerialNumber & "', 12)")
                Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
                Contexto.ObterCertificadoBO(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria, My.Computer.Name.ToUpper(), Serie.ToUpper())
                ' The note is built from NotaDoFornecedor and carries the certificate serial
                ' registered above.
                Dim Nota As New TNFe(NotaDoFornecedor(), Cert.SerialNumber, 1, True)
                Dim Envio As New TEnviNFe With {.indSinc = TEnviNFeIndSinc.Sincrono, .NFe = {Nota}}
                ' Synchronous send for MG in homologation; status 100 means the note was
                ' authorised, so a note now exists for the distribution to return.
                Assert.Equal("100", CType(Envio.Enviar(TipoUF.MG, TipoAmbiente.Homologacao, False, Cert.SerialNumber, 12, "3101", False).Item, TProtNFe).infProt.cStat)

                Dim BP As New ManifestacaoNFeBP(Enumerador.ModuloSistema.FATGER, BancoFixture.Usuario())
                BP.DFeSefaz(0)

                ' The key is the infNFe Id without its "NFe" prefix. Exactly one stored summary
                ' must match it.
                Dim Guardada As ManifestacaoNFeBO = Assert.Single(BP.Consultar(BancoFixture.CdPessoaUsuaria, DsChaveNfe:=Nota.infNFe.Id.Replace("NFe", "")))
                ' 3,100 L × 6.25 = 19,375.00; under pt-BR this checks that the total was not
                ' misread because of the comma decimal separator.
                Assert.Equal(19375D, CDec(Guardada.VlTotal))
            Finally
                Banco.Executar("DELETE" & DoComputador)
                Thread.CurrentThread.CurrentCulture = Cultura
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A distributor's NF-e 3101 of 3,100 L of diesel at 6.25 to the station (company 1's CNPJ).
    ''' </summary>
    Private Shared Function NotaDoFornecedor() As NFCapa
        ' Both issuer and recipient are in MG (state code 31, city 3106200), matching the
        ' TipoUF.MG used when sending.
        Dim NF As New NFCapa With {
            .UF = 31, .Sequencial = 31013101, .NaturezaOpercao = "VENDA DE COMBUSTIVEL", .Modelo = "55", .Serie = 1, .NumeroNF = 3101,
            .cMunFG = "3106200", .DataEmissao = Now, .TipoOperacao = TNFeInfNFeIdeTpNF._1__Saida, .TipoEmissao = TNFeInfNFeIdeTpEmis.Normal,
            .Ambiente = TipoAmbiente.Homologacao, .finNFe = TFinNFe._0__Normal, .indPres = TNFeInfNFeIdeIndPres._1__Operação_presencial,
            .EmissorCNPJ = "44555666000181", .EmissorRazaoSocial = "DISTRIBUIDORA DE TESTE SA", .EmissorNomeFantasia = "DISTRIBUIDORA",
            .EmissorInscricaoEstadual = "0010020030040", .EmissorRegimeTributario = 3, .EmissorLogradouro = "RUA DOS ANDRADAS",
            .EmissorNumLogradouro = "50", .EmissorBairro = "CENTRO", .EmissorCodigoCidade = "3106200", .EmissorCidade = "BELO HORIZONTE",
            .EmissorUF = "MG", .EmissorCEP = "30120000", .EmissorFone = "3133335555",
            .DestCNPJ = "11222333000181", .DestRazaoSocial = "POSTO DE TESTE LTDA", .DestInscricaoEstadual = "0623079040081",
            .DestLogradouro = "AVENIDA AFONSO PENA", .DestNumLogradouro = "100", .DestBairro = "CENTRO", .DestCodigoMunIBGE = "3106200",
            .DestNomCid = "BELO HORIZONTE", .DestUF = "MG", .DestCEP = "30130000",
            .modFrete = TNFeInfNFeTranspModFrete._5__Transporte_próprio_por_conta_de_terceiros}
        ' One item whose vProd equals qCom × vUnCom: 3100 × 6.25 = 19375.
        NF.NFIten = New List(Of NFIten) From {New NFIten With {
            .OrdemItem = 1, .cProd = "2", .cEAN = "SEM GTIN", .xProd = "OLEO DIESEL S10", .NCM = "27101921", .CEST = "0600600", .indEscala = "S",
            .CFOP = "5656", .uCom = "L", .qCom = 3100D, .vUnCom = 6.25D, .vProd = 19375D, .indTot = TNFeInfNFeDetProdIndTot.Item1,
            .cProdANP = "820101034", .descANP = "OLEO DIESEL B S10 - COMUM", .ICMSCodigo = 60, .ICMSCST = 60, .ICMSorig = 0, .PISCST = 4, .COFINSCST = 4,
            .IPIcEnq = 999, .IPICST = "53", .DsModeloNF = "55"}}
        ' The single cash payment equals the item total, so payments and products agree.
        NF.Pagamento = New List(Of NFPagamento) From {New NFPagamento With {.tPag = TNFeInfNFePagTPag.Dinheiro, .vPag = 19375D}}
        Return NF
    End Function

End Class
