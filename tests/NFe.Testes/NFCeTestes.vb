Imports System.IO
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports Xunit

Public Class NFCeTestes

    ''' <summary>
    ''' The offline NFC-e of NotaSaidaBO._salvarNFCeOffLine: TNFe builds, signs and adds the QR code,
    ''' the XML is saved in XmlOffLine, and DANFENFCe prints its DANFE from there.
    ''' </summary>
    <Fact>
    Public Sub NFCeOffLineEhAssinadaSalvaEImpressaEmPDF()
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlOffLine"))
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Danfe"))
        Using Cert As New CertificadoDeTeste()
            Dim Nota As New TNFe(NovaNFCe(), Cert.SerialNumber, 1, False, "000001", "TOKENDOCSC")
            Dim Chave As String = Nota.infNFe.Id.Replace("NFe", "")
            Dim CaminhoXml As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & Chave & ".xml"
            Nota.Salvar(CaminhoXml)

            ' The saved document keeps a valid signature of infNFe, the change goes to vTroco, and
            ' the offline QR code carries key, version 2, tpAmb 2, day, vNF and the CSC id.
            Dim Documento As New XmlDocument() With {.PreserveWhitespace = True}
            Documento.LoadXml(File.ReadAllText(CaminhoXml))
            Dim Assinatura As New SignedXml(Documento)
            Assinatura.LoadXml(CType(Documento.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")(0), XmlElement))
            Assert.True(Assinatura.CheckSignature(Cert.Certificado, True))
            Assert.Equal("http://www.portalfiscal.inf.br/nfe", Documento.DocumentElement.NamespaceURI)
            Assert.Equal("9", Documento.GetElementsByTagName("tpEmis")(0).InnerText)
            Assert.Equal(1, Documento.GetElementsByTagName("detPag").Count)
            Assert.Equal("10.00", Documento.GetElementsByTagName("vTroco")(0).InnerText)
            Assert.Contains("?p=" & Chave & "|2|2|" & Now.ToString("dd") & "|50.00|", Nota.infNFeSupl.qrCode.Data)
            Assert.Contains("|000001|", Nota.infNFeSupl.qrCode.Data)

            Dim Danfe As New PDF.DANFENFCe()
            Danfe.GetDANFCe(Nothing, Chave, False, True, "CONSUMIDOR", Nothing, Nothing, 0, 21, "FRENTISTA", Nothing, 0, Nothing)

            Dim CaminhoPdf As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Chave & "-Nfce.pdf"
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(CaminhoPdf), 0, 4))
            Dim Leitor As New iTextSharp.text.pdf.PdfReader(CaminhoPdf)
            Assert.Equal(1, Leitor.NumberOfPages)
            Dim Texto As String = TextoDoPdf(Leitor)
            Assert.Contains("DANFE NFC-e Documento Auxiliar", Texto)
            Assert.Contains("SEM VALOR FISCAL", Texto)
            Assert.Contains("50,00", Texto)
        End Using
    End Sub

    ''' <summary>
    ''' Under pt-BR, as the program runs, the offline NFC-e's thermal slip on the Bematech
    ''' MP-4200, the MP-4000 and the Epson (the ESC/POS stand-in printing to a file) shows the item's
    ''' unit price and total of the XML. Type 103 reads the note from its file, with no database.
    ''' </summary>
    <Fact>
    Public Sub CupomTermicoDaNFCeTrazPrecoETotalDoItem()
        Dim Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlOffLine"))
        Using Cert As New CertificadoDeTeste()
            Try
                Dim NF As NFCapa = NovaNFCe()
                NF.NumeroNF = 1952
                With NF.NFIten(0) : .qCom = 20D : .vUnCom = 5.79D : .vProd = 115.8D : End With
                Dim Nota As New TNFe(NF, Cert.SerialNumber, 1, False, "000001", "TOKENDOCSC")
                Dim Chave As String = Nota.infNFe.Id.Replace("NFe", "")
                Dim CaminhoXml As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & Chave & ".xml"
                Nota.Salvar(CaminhoXml)
                For Each Modelo In {Enumerador.ModeloImpressora.Bematech, Enumerador.ModeloImpressora.BematechFiscalModificado, Enumerador.ModeloImpressora.Epson}
                    Dim Impressao As String = Path.GetTempFileName()
                    Call New PDF.DANFENFCe().ImprimirDanfeNFCe(Nothing, Chave, True, Modelo, Impressao, CaminhoXml, 1, 103, "CONSUMIDOR", "", "", "", 0, 21, "FRENTISTA", "", 0, 0D, False, False, "")
                    Dim Linha As String = File.ReadAllLines(Impressao, Text.Encoding.GetEncoding(1252)).First(Function(L) L.Contains(" 20,000 "))
                    File.Delete(Impressao)
                    Assert.Matches(" 5,790 +115,80", Linha)
                Next
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = Cultura
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The access key example of the NF-e integration manual: 43 digits of the note (model in place)
    ''' and the modulo 11 check digit 5.
    ''' </summary>
    <Fact>
    Public Sub ChaveDeAcessoLevaOModeloEODigitoModulo11()
        Assert.Equal("52060433009911002506550120000007800267301615", Util.GetChaveAcesso(52, New Date(2006, 4, 1), "33009911002506", "12", "780", 0, 26730161, "55"))
    End Sub

    ''' <summary>
    ''' A fuel sale of 10 L at 5.00 paid with 60.00 in cash and 10.00 change, in homologation.
    ''' </summary>
    Private Shared Function NovaNFCe() As NFCapa
        Dim NF As New NFCapa With {
            .UF = 31, .Sequencial = 12345678, .NaturezaOpercao = "VENDA DE COMBUSTIVEL", .Modelo = "65", .Serie = 1, .NumeroNF = 1951,
            .cMunFG = "3106200", .DataEmissao = Now, .TipoOperacao = TNFeInfNFeIdeTpNF._1__Saida,
            .TipoEmissao = TNFeInfNFeIdeTpEmis._9__Contingência_Off_Line_da_NFC_e, .Ambiente = TipoAmbiente.Homologacao,
            .finNFe = TFinNFe._0__Normal, .indPres = TNFeInfNFeIdeIndPres._1__Operação_presencial,
            .JustificativaContingencia = "Nao existe internet no momento da transmissao da nota", .DataContingencia = Now,
            .EmissorCNPJ = "11222333000181", .EmissorRazaoSocial = "POSTO DE TESTE LTDA", .EmissorNomeFantasia = "POSTO TESTE",
            .EmissorInscricaoEstadual = "0623079040081", .EmissorRegimeTributario = 3, .EmissorLogradouro = "AVENIDA AFONSO PENA",
            .EmissorNumLogradouro = "100", .EmissorBairro = "CENTRO", .EmissorCodigoCidade = "3106200", .EmissorCidade = "BELO HORIZONTE",
            .EmissorUF = "MG", .EmissorCEP = "30130000", .EmissorFone = "3133334444",
            .modFrete = TNFeInfNFeTranspModFrete._5__Transporte_próprio_por_conta_de_terceiros,
            .DsInformacaoAdicional = "Tributos aproximados R$ 10,00"}
        NF.NFIten = New List(Of NFIten) From {New NFIten With {
            .OrdemItem = 1, .cProd = "1", .cEAN = "SEM GTIN", .xProd = "GASOLINA COMUM", .NCM = "27101259", .CEST = "0600200", .indEscala = "S",
            .CFOP = "5656", .uCom = "L", .qCom = 10D, .vUnCom = 5D, .vProd = 50D, .indTot = TNFeInfNFeDetProdIndTot.Item1,
            .cProdANP = "320102001", .descANP = "GASOLINA C COMUM", .ICMSCodigo = 60, .ICMSCST = 60, .ICMSorig = 0, .PISCST = 4, .COFINSCST = 4,
            .CdAbastecimento = 10, .DsModeloNF = "65", .nBico = 1, .nBomba = 1, .nTanque = 1, .vEncIni = 1000D, .vEncFin = 1010D}}
        NF.Pagamento = New List(Of NFPagamento) From {
            New NFPagamento With {.tPag = TNFeInfNFePagTPag.Dinheiro, .vPag = 60D},
            New NFPagamento With {.vlTroco = -10D}}
        Return NF
    End Function

    ''' <summary>
    ''' The text of every content stream of the PDF (images left out), one byte per character.
    ''' </summary>
    Private Shared Function TextoDoPdf(ByVal Leitor As iTextSharp.text.pdf.PdfReader) As String
        Dim Texto As New Text.StringBuilder
        For i As Integer = 1 To Leitor.XrefSize - 1
            Dim Objeto = Leitor.GetPdfObject(i)
            If Objeto IsNot Nothing AndAlso Objeto.IsStream() AndAlso Not iTextSharp.text.pdf.PdfName.IMAGE.Equals(CType(Objeto, iTextSharp.text.pdf.PRStream).Get(iTextSharp.text.pdf.PdfName.SUBTYPE)) Then
                Texto.Append(Text.Encoding.GetEncoding("ISO-8859-1").GetString(iTextSharp.text.pdf.PdfReader.GetStreamBytes(CType(Objeto, iTextSharp.text.pdf.PRStream))))
            End If
        Next
        Return Texto.ToString()
    End Function

End Class
