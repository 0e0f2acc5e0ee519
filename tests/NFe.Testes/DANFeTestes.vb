' Builds and signs an NF-e with the throwaway certificate from CertificadoDeTeste. It wraps the
' note with a hand-made authorization protocol into an nfeProc in XmlDeContingencia, asks
' PDF.DANFe for the A4 DANFE and searches the raw content of every page for the expected text.
' NovaNFe is Friend Shared so other tests in the assembly can build the same note.
Imports System.IO
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports Xunit

Public Class DANFeTestes

    ''' <summary>
    ''' The A4 DANFE as NotaSaidaBO._imprimirDanfe asks for it (connection, key, outgoing note): the
    ''' authorized nfeProc is found in XmlDeContingencia and the PDF is saved as key + "-Nfe.pdf"
    ''' with the key, the protocol, both parties, the item and the total.
    ''' </summary>
    <Fact>
    Public Sub DanfeA4DaNotaAutorizadaEhSalvaEmPDF()
        ' Both folders must exist before the XML is saved and the PDF is written.
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlDeContingencia"))
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Danfe"))
        ' Disposing the certificate at the end removes it from the user's store.
        Using Cert As New CertificadoDeTeste()
            Dim Nota As New TNFe(NovaNFe(), Cert.SerialNumber, 1, True)
            Dim Chave As String = Nota.infNFe.Id.Replace("NFe", "")
            ' The protocol reuses the signature's digest value and the note's key, so it matches
            ' this note.
            Dim Protocolo As New TProtNFe With {.versao = "4.00", .infProt = New TProtNFeInfProt With {
                .tpAmb = "2", .chNFe = Chave, .dhRecbto = "2024-05-10T10:00:00-03:00", .nProt = "131240000012345",
                .digVal = Nota.Signature.SignedInfo.Reference.DigestValue, .cStat = "100", .xMotivo = "Autorizado o uso da NF-e"}}
            ' The file is named after the key, which is all GetDANFe is given to find it.
            Call New TNfeProc(Nota, Protocolo).Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Chave & ".xml")

            Call New PDF.DANFe().GetDANFe(Nothing, Chave, False)

            Dim Leitor As New iTextSharp.text.pdf.PdfReader(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Chave & "-Nfe.pdf")
            ' Each page's content stream is decoded one byte per character, so literal text in the
            ' PDF can be matched as a plain string.
            Dim Texto As String = String.Concat(Enumerable.Range(1, Leitor.NumberOfPages).Select(Function(i) Text.Encoding.GetEncoding("ISO-8859-1").GetString(Leitor.GetPageContent(i))))
            ' The 44-digit key is expected in 11 groups of 4 separated by spaces.
            Assert.Contains(String.Join(" ", Enumerable.Range(0, 11).Select(Function(i) Chave.Substring(i * 4, 4))), Texto)
            Assert.Contains("131240000012345", Texto)
            Assert.Contains("POSTO DE TESTE LTDA", Texto)
            Assert.Contains("33000167000101", Texto)
            Assert.Contains("27101921", Texto)
            ' 1000 L × 5.40 = 5400, printed in Brazilian format as "5.400,00".
            Assert.Contains("5.400,00", Texto)
        End Using
    End Sub

    ''' <summary>
    ''' 1000 L of diesel at 5.40 to a company in homologation.
    ''' </summary>
    Friend Shared Function NovaNFe() As NFCapa
        Dim NF As New NFCapa With {
            .UF = 31, .Sequencial = 87654321, .NaturezaOpercao = "VENDA DE COMBUSTIVEL", .Modelo = "55", .Serie = 1, .NumeroNF = 320,
            .cMunFG = "3106200", .DataEmissao = Now, .TipoOperacao = TNFeInfNFeIdeTpNF._1__Saida,
            .TipoEmissao = TNFeInfNFeIdeTpEmis.Normal, .Ambiente = TipoAmbiente.Homologacao,
            .finNFe = TFinNFe._0__Normal, .indPres = TNFeInfNFeIdeIndPres._1__Operação_presencial,
            .EmissorCNPJ = "11222333000181", .EmissorRazaoSocial = "POSTO DE TESTE LTDA", .EmissorNomeFantasia = "POSTO TESTE",
            .EmissorInscricaoEstadual = "0623079040081", .EmissorRegimeTributario = 3, .EmissorLogradouro = "AVENIDA AFONSO PENA",
            .EmissorNumLogradouro = "100", .EmissorBairro = "CENTRO", .EmissorCodigoCidade = "3106200", .EmissorCidade = "BELO HORIZONTE",
            .EmissorUF = "MG", .EmissorCEP = "30130000", .EmissorFone = "3133334444",
            .DestCNPJ = "33000167000101", .DestRazaoSocial = "TRANSPORTADORA CLIENTE SA", .DestInscricaoEstadual = "0010020030040",
            .DestLogradouro = "RUA DOS ANDRADAS", .DestNumLogradouro = "50", .DestBairro = "CENTRO", .DestCodigoMunIBGE = "3106200",
            .DestNomCid = "BELO HORIZONTE", .DestUF = "MG", .DestCEP = "30120000",
            .modFrete = TNFeInfNFeTranspModFrete._5__Transporte_próprio_por_conta_de_terceiros}
        ' The item's vProd of 5400 is qCom × vUnCom, and the single cash payment below is the same
        ' 5400.
        NF.NFIten = New List(Of NFIten) From {New NFIten With {
            .OrdemItem = 1, .cProd = "2", .cEAN = "SEM GTIN", .xProd = "OLEO DIESEL S10", .NCM = "27101921", .CEST = "0600600", .indEscala = "S",
            .CFOP = "5656", .uCom = "L", .qCom = 1000D, .vUnCom = 5.4D, .vProd = 5400D, .indTot = TNFeInfNFeDetProdIndTot.Item1,
            .cProdANP = "820101034", .descANP = "OLEO DIESEL B S10 - COMUM", .ICMSCodigo = 60, .ICMSCST = 60, .ICMSorig = 0, .PISCST = 4, .COFINSCST = 4,
            .IPIcEnq = 999, .IPICST = "53", .DsModeloNF = "55"}}
        NF.Pagamento = New List(Of NFPagamento) From {New NFPagamento With {.tPag = TNFeInfNFePagTPag.Dinheiro, .vPag = 5400D}}
        Return NF
    End Function

End Class
