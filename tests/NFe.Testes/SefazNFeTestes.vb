' Runs NF-e (model 55) and NFC-e (model 65) through the library's request classes against a local
' SEFAZ service that SefazDeTeste starts, and checks the cStat each reply carries. One test walks
' each note from authorisation through events, distribution, cancellation and voiding, and then
' sends the refused cases. NovaNota builds the NFCapa that TNFe signs, Enviar submits it and
' returns the protocol, and Descompactar unzips distribution documents. Emitente, Destinatario and
' Amb are shared by every request, and the steps depend on order: cancellation and voiding expect
' an authorised note.
Imports System.Configuration
Imports System.IO
Imports System.IO.Compression
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports Xunit

''' <summary>
''' The NF-e services through 008's classes, as NotaSaidaBO and ManifestacaoNFeBO call them, against
''' the SEFAZ stand-in the settings point at (App.config).
''' </summary>
Public Class SefazNFeTestes

    ''' <summary>
    ''' Emitente is the issuer's CNPJ in NovaNota and the author of the correction letter,
    ''' cancellation and voiding requests, and Destinatario is the recipient of model 55 notes.
    ''' </summary>
    Private Const Emitente As String = "11222333000181"
    Private Const Destinatario As String = "33000167000101"
    Private Const Amb As TipoAmbiente = TipoAmbiente.Homologacao

    ''' <summary>
    ''' An NF-e and an NFC-e of our own: status, authorisation (the protocol answers the key and the
    ''' signature's digest), situation, correction letter, the recipient's acknowledgement, its
    ''' distribution and download, cancellation, then voiding of an unused number. Refused: a note
    ''' changed after signing (297), the same key again (204), an unknown key (217), an unknown
    ''' receipt (106) and voiding a number in use (241).
    ''' </summary>
    <Fact>
    Public Sub NFeENFCeAutorizadasConsultadasCorrigidasECanceladas()
        ' The port comes from the wsNFeRecepcao setting, so the started service listens where the
        ' library sends requests. The certificate's serial number is passed to every call as
        ' Serie.
        Using Sefaz As New SefazDeTeste(New Uri(ConfigurationManager.AppSettings("wsNFeRecepcao")).Port), Cert As New CertificadoDeTeste()
            Dim Serie As String = Cert.SerialNumber
            ' A random number keeps repeated runs from resending an earlier key when a service
            ' left by another run answers. Numero+5 is the largest number used, which stays below
            ' 900005.
            Dim Numero As Integer = New Random().Next(1000, 900000)

            ' The reply's cUF "31" is the UF = 31 that NovaNota puts in every note.
            Dim Status As TRetConsStatServ = New TConsStatServ().Consultar(TipoUF.MG, Amb, False, Serie)
            Assert.Equal("107", Status.cStat)
            Assert.Equal("31", Status.cUF)

            ' The access key includes the model, so both models can use the same Numero. Voiding
            ' Numero+1 to Numero+2 likewise happens once for each model.
            For Each Modelo As String In {"55", "65"}
                Dim Nota As New TNFe(NovaNota(Modelo, Numero), Serie, 1, True, "000001", "TOKENDOCSC")
                ' Id is "NFe" followed by the key, and the key alone is what the protocol, queries
                ' and events use.
                Dim Chave As String = Nota.infNFe.Id.Replace("NFe", "")
                Dim Prot As TProtNFe = Enviar(Nota, Serie, Modelo = "65")
                Assert.Equal("100", Prot.infProt.cStat)
                Assert.Equal(Chave, Prot.infProt.chNFe)
                Assert.Equal(Nota.Signature.SignedInfo.Reference.DigestValue, Prot.infProt.digVal)
                ' This sends the same signed note a second time, which must be refused as a
                ' duplicate.
                Assert.Equal("204", Enviar(Nota, Serie, Modelo = "65").infProt.cStat)

                Dim Situacao As TRetConsSitNFe = New TConsSitNFe(Chave).Consultar(TipoUF.MG, Amb, False, Serie, Modelo = "65")
                Assert.Equal("100", Situacao.cStat)
                Assert.Equal(Prot.infProt.nProt, Situacao.protNFe.infProt.nProt)

                If Modelo = "55" Then
                    Dim CCe As TRetEvento = New TEnvEvento(Emitente, Amb, Chave, New List(Of String) From {"Placa do veiculo ABC1D23"}, "1", Serie).Enviar(TipoUF.MG, Amb, False, Serie, 12, False).retEvento(0)
                    Assert.Equal({"135", Chave, "110110"}, {CCe.infEvento.cStat, CCe.infEvento.chNFe, CCe.infEvento.tpEvento})

                    Dim Ciencia As TRetEvento = New TEnvEvento(Destinatario, Amb, Chave, "", TEventoInfEventoDetEventoDescEvento.CienciadaOperacao, Serie).Enviar(TipoUF.MG, Amb, False, Serie, 12, False).retEvento(0)
                    Assert.Equal({"135", "210210"}, {Ciencia.infEvento.cStat, Ciencia.infEvento.tpEvento})

                    ' The recipient gets the summary, the correction letter's, then (acknowledged) the whole note.
                    Dim Dist As retDistDFeInt = New distDFeInt(Amb, Destinatario, TipoUF.MG, 0, False).Consultar(TipoUF.MG, Serie)
                    Assert.Equal("138", Dist.cStat)
                    ' Distribution from NSU 0 returns every document the recipient has. Filtering
                    ' on this key keeps only the three documents for this note.
                    Dim Docs = Dist.loteDistDFeInt.docZip.Where(Function(D) Descompactar(D.Value).Contains(Chave)).ToList()
                    Assert.Equal({"resNFe_v1.00.xsd", "resEvento_v1.00.xsd", "procNFe_v1.00.xsd"}, Docs.Select(Function(D) D.schema))
                    ' The first document, the summary, must carry the same protocol number as the
                    ' authorisation.
                    Assert.Equal(Prot.infProt.nProt, Util.Deserializar(Of resNFe)(Descompactar(Docs(0).Value)).nProt)
                    Dim Baixada As String = Text.Encoding.UTF8.GetString(New TDownloadNFe(Chave, Destinatario, Amb).DownloadNFe(TipoUF.MG, Amb, False, Serie, False))
                    Assert.Contains("<nProt>" & Prot.infProt.nProt & "</nProt>", Baixada)
                End If

                ' The cancellation is built from the processed note (the note plus its protocol),
                ' which supplies the key and the protocol being cancelled.
                Dim Cancelamento As New TEnvEvento(Emitente, New TNfeProc(Nota, Prot), "Cancelamento por erro de digitacao", TipoUF.MG, Serie, False, Nothing)
                Dim Cancelada As TRetEvento = Cancelamento.Enviar(TipoUF.MG, Amb, False, Serie, 12, Modelo = "65").retEvento(0)
                Assert.Equal({"135", "110111"}, {Cancelada.infEvento.cStat, Cancelada.infEvento.tpEvento})
                Assert.Equal("101", New TConsSitNFe(Chave).Consultar(TipoUF.MG, Amb, False, Serie, Modelo = "65").cStat)
                ' After cancellation, a second correction letter (sequence "2") is refused with
                ' 218.
                Assert.Equal("218", New TEnvEvento(Emitente, Amb, Chave, New List(Of String) From {"Placa do veiculo ABC1D24"}, "2", Serie).Enviar(TipoUF.MG, Amb, False, Serie, 12, False).retEvento(0).infEvento.cStat)

                ' Numero+1 to Numero+2 were never issued, so voiding them succeeds.
                Dim Inutilizada As TRetInutNFe = New TInutNFe(TipoUF.MG, Emitente, Modelo, 1, Amb, Serie, Numero + 1, Numero + 2, "Numeracao pulada por falha do sistema").Enviar(TipoUF.MG, Amb, False, Serie, 12, Modelo = "65")
                Assert.Equal("102", Inutilizada.infInut.cStat)
                Assert.Equal("241", New TInutNFe(TipoUF.MG, Emitente, Modelo, 1, Amb, Serie, Numero, Numero, "Numeracao usada por engano no sistema").Enviar(TipoUF.MG, Amb, False, Serie, 12, Modelo = "65").infInut.cStat)
            Next

            ' TNFe signs the note when it is built, so changing xNome afterwards breaks the
            ' signature. The refused note is never recorded, which is why its key then returns
            ' 217.
            Dim Alterada As New TNFe(NovaNota("55", Numero + 5), Serie, 1, True)
            Alterada.infNFe.emit.xNome = "OUTRO EMITENTE"
            Assert.Equal("297", Enviar(Alterada, Serie, False).infProt.cStat)
            Assert.Equal("217", New TConsSitNFe(Alterada.infNFe.Id.Replace("NFe", "")).Consultar(TipoUF.MG, Amb, False, Serie, False).cStat)
            Assert.Equal("106", New TConsReciNFe("311000000000999").Consultar(TipoUF.MG, Amb, False, Serie, False).cStat)
        End Using
    End Sub

    ''' <summary>
    ''' Sends a synchronous batch of one note. The batch must be accepted (104), and Item then holds
    ''' that note's protocol, which the caller checks.
    ''' </summary>
    Private Shared Function Enviar(ByVal Nota As TNFe, ByVal Serie As String, ByVal NFCe As Boolean) As TProtNFe
        Dim Envio As New TEnviNFe With {.indSinc = TEnviNFeIndSinc.Sincrono, .NFe = {Nota}}
        Dim Retorno As TRetEnviNFe = Envio.Enviar(TipoUF.MG, Amb, False, Serie, 12, "1", NFCe)
        Assert.Equal("104", Retorno.cStat)
        Return CType(Retorno.Item, TProtNFe)
    End Function

    ''' <summary>
    ''' Distribution documents arrive gzip-compressed, and this reads one into text so the caller
    ''' can search it and deserialize it.
    ''' </summary>
    Private Shared Function Descompactar(ByVal Dados As Byte()) As String
        Using Leitor As New StreamReader(New GZipStream(New MemoryStream(Dados), CompressionMode.Decompress))
            Return Leitor.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' 100 L of diesel at 5.40 to a company (NF-e), or 10 L of gasoline to a consumer (NFC-e).
    ''' </summary>
    Private Shared Function NovaNota(ByVal Modelo As String, ByVal Numero As Integer) As NFCapa
        Dim NF As New NFCapa With {
            .UF = 31, .Sequencial = 12345678, .NaturezaOpercao = "VENDA DE COMBUSTIVEL", .Modelo = Modelo, .Serie = 1, .NumeroNF = Numero,
            .cMunFG = "3106200", .DataEmissao = Now, .TipoOperacao = TNFeInfNFeIdeTpNF._1__Saida, .TipoEmissao = TNFeInfNFeIdeTpEmis.Normal,
            .Ambiente = Amb, .finNFe = TFinNFe._0__Normal, .indPres = TNFeInfNFeIdeIndPres._1__Operação_presencial,
            .EmissorCNPJ = Emitente, .EmissorRazaoSocial = "POSTO DE TESTE LTDA", .EmissorNomeFantasia = "POSTO TESTE",
            .EmissorInscricaoEstadual = "0623079040081", .EmissorRegimeTributario = 3, .EmissorLogradouro = "AVENIDA AFONSO PENA",
            .EmissorNumLogradouro = "100", .EmissorBairro = "CENTRO", .EmissorCodigoCidade = "3106200", .EmissorCidade = "BELO HORIZONTE",
            .EmissorUF = "MG", .EmissorCEP = "30130000", .EmissorFone = "3133334444",
            .modFrete = TNFeInfNFeTranspModFrete._5__Transporte_próprio_por_conta_de_terceiros}
        ' Only model 55 gets a recipient, and the NFC-e is issued without one.
        If Modelo = "55" Then
            With NF
                .DestCNPJ = Destinatario : .DestRazaoSocial = "TRANSPORTADORA CLIENTE SA" : .DestInscricaoEstadual = "0010020030040"
                .DestLogradouro = "RUA DOS ANDRADAS" : .DestNumLogradouro = "50" : .DestBairro = "CENTRO" : .DestCodigoMunIBGE = "3106200"
                .DestNomCid = "BELO HORIZONTE" : .DestUF = "MG" : .DestCEP = "30120000"
            End With
        End If
        ' DsModeloNF is copied from Modelo, so the item follows the same model rules as the note.
        NF.NFIten = New List(Of NFIten) From {New NFIten With {
            .OrdemItem = 1, .cProd = "2", .cEAN = "SEM GTIN", .xProd = "OLEO DIESEL S10", .NCM = "27101921", .CEST = "0600600", .indEscala = "S",
            .CFOP = "5656", .uCom = "L", .qCom = 100D, .vUnCom = 5.4D, .vProd = 540D, .indTot = TNFeInfNFeDetProdIndTot.Item1,
            .cProdANP = "820101034", .descANP = "OLEO DIESEL B S10 - COMUM", .ICMSCodigo = 60, .ICMSCST = 60, .ICMSorig = 0, .PISCST = 4, .COFINSCST = 4,
            .IPIcEnq = 999, .IPICST = "53", .DsModeloNF = Modelo}}
        NF.Pagamento = New List(Of NFPagamento) From {New NFPagamento With {.tPag = TNFeInfNFePagTPag.Dinheiro, .vPag = 540D}}
        Return NF
    End Function

End Class
