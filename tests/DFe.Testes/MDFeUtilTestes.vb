Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe
Imports DFe.Classes.Entidades
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports MDFe.Classes.Servicos.Autorizacao
Imports MDFe.Utils.Configuracoes
Imports Xunit

Public Class MDFeUtilTestes

    Private Const NsMDFe As String = "http://www.portalfiscal.inf.br/mdfe"
    Private Const ChaveNFe As String = "35240512345678000195550010000004561000004567"

    <Fact>
    Public Sub EnviarAssinaOManifestoEDevolveORecibo()
        Using sefaz As New SefazDeTeste("<retEnviMDFe xmlns=""" & NsMDFe & """ versao=""3.00""><tpAmb>2</tpAmb><cUF>35</cUF><verAplic>teste</verAplic>" &
                                        "<cStat>103</cStat><xMotivo>Arquivo recebido com sucesso</xMotivo><infRec><nRec>351000000000123</nRec>" &
                                        "<dhRecbto>2024-05-10T08:00:05-03:00</dhRecbto><tMed>1</tMed></infRec></retEnviMDFe>")
            ' Built as MDFeBO._enviarParaSefaz does: the certificate settings, environment and state
            ' go to MDFeUtil, which signs, validates against the schema folder and sends.
            Dim mdfeUtil As New MDFeUtil("senha", CriarCertificado(), "", TipoAmbiente.Homologacao, 35, True)
            MDFeConfiguracao.UrlWebService = sefaz.Url
            EscreverSchema()
            Dim objNota = MontarMDFe()

            Dim retorno = mdfeUtil.Enviar(objNota)

            Assert.Equal("351000000000123", retorno.InfRec.NRec)
            ' MDFeBO cuts the access key from the exchange after "Id=".
            Dim chave As String = retorno.RetornoCompleto.Substring(retorno.RetornoCompleto.IndexOf("Id=") + 8, 44)
            Assert.Equal("MDFe" & chave, objNota.InfMDFe.Id)
            Assert.StartsWith("3524051234567800019558000000000123100000123", chave)

            ' What SEFAZ received reads back into the same manifest, and its signature holds.
            Dim soap As New XmlDocument With {.PreserveWhitespace = True}
            soap.LoadXml(sefaz.Recebido)
            Dim lote As New XmlDocument With {.PreserveWhitespace = True}
            lote.LoadXml(soap.GetElementsByTagName("enviMDFe", NsMDFe)(0).OuterXml)
            Dim lido = MDFeEnviMDFe.LoadXmlString(lote.OuterXml)
            Assert.Equal("12345678000195", lido.MDFe.InfMDFe.Emit.CNPJ)
            Assert.Equal(123, lido.MDFe.InfMDFe.Ide.NMDF)
            Assert.Equal(Estado.MG, lido.MDFe.InfMDFe.Ide.UFFim)
            Assert.Equal("ABC1D23", CType(lido.MDFe.InfMDFe.InfModal.Modal, MDFe.Classes.Informacoes.MDFeRodo).VeicTracao.Placa)
            Assert.Equal(ChaveNFe, lido.MDFe.InfMDFe.InfDoc.InfMunDescarga(0).InfNFe(0).ChNFe)
            Assert.Equal(2, lido.MDFe.InfMDFe.Tot.CUnid)

            Dim assinatura As New SignedXml(lote)
            assinatura.LoadXml(CType(lote.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)(0), XmlElement))
            Assert.True(assinatura.CheckSignature())
        End Using
    End Sub

    <Fact>
    Public Sub EncerrarEnviaOProtocoloDoXmlAutorizado()
        Const Chave As String = "35240512345678000195580000000001231000001234"
        Using sefaz As New SefazDeTeste("<retEventoMDFe xmlns=""" & NsMDFe & """ versao=""3.00""><infEvento><tpAmb>2</tpAmb><verAplic>teste</verAplic>" &
                                        "<cOrgao>35</cOrgao><cStat>135</cStat><xMotivo>Evento registrado e vinculado a MDF-e</xMotivo>" &
                                        "<chMDFe>" & Chave & "</chMDFe><tpEvento>110112</tpEvento><nSeqEvento>1</nSeqEvento>" &
                                        "<nProt>935240000000077</nProt></infEvento></retEventoMDFe>")
            Dim mdfeUtil As New MDFeUtil("senha", CriarCertificado(), "", TipoAmbiente.Homologacao, 35, True)
            MDFeConfiguracao.UrlWebService = sefaz.Url
            ' The authorized process XML, as MDFeBO stores it in DsXML.
            Dim proc As New MDFe.Classes.Retorno.MDFeProcMDFe
            proc.MDFe = MontarMDFe()
            proc.MDFe.InfMDFe.Id = "MDFe" & Chave
            proc.ProtMDFe = New MDFe.Classes.Retorno.MDFeRetRecepcao.MDFeProtMDFe With {
                .InfProt = New MDFe.Classes.Retorno.MDFeRetRecepcao.MDFeInfProt With {.TpAmb = TipoAmbiente.Homologacao, .ChMDFe = Chave, .NProt = "935240000000011", .CStat = 100}
            }

            Dim retorno = mdfeUtil.Encerrar(FuncoesXml.ClasseParaXmlString(proc))

            Assert.Equal(135, retorno.InfEvento.CStat)
            ' The closing event names the manifest and the authorization protocol of the process XML;
            ' MDFeBO reads the protocol back from the sent XML after "<nProt>".
            Dim evento = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)
            Assert.Equal(Chave, evento.InfEvento.ChMDFe)
            Assert.Equal("935240000000011", retorno.EnvioXmlString.Substring(retorno.EnvioXmlString.IndexOf("<nProt>") + 7, 15))
        End Using
    End Sub

    ''' <summary>The manifest as MDFeBO._enviarParaSefaz fills it (road modal, one NF-e).</summary>
    Private Shared Function MontarMDFe() As MDFe.Classes.Informacoes.MDFe
        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        With objNota
            .InfMDFe.Ide.CUF = 35
            .InfMDFe.Ide.TpAmb = TipoAmbiente.Homologacao
            .InfMDFe.Ide.TpEmit = 2
            .InfMDFe.Ide.Mod = ModeloDocumento.MDFe
            .InfMDFe.Ide.Serie = 0
            .InfMDFe.Ide.NMDF = 123
            .InfMDFe.Ide.CMDF = 123
            .InfMDFe.Ide.Modal = 1
            .InfMDFe.Ide.DhEmi = New Date(2024, 5, 10, 8, 0, 0)
            .InfMDFe.Ide.TpEmis = 1
            .InfMDFe.Ide.ProcEmi = MDFe.Classes.Flags.MDFeIdentificacaoProcessoEmissao.EmissaoComAplicativoContribuinte
            .InfMDFe.Ide.VerProc = "1.0.0"
            .InfMDFe.Ide.UFIni = 35
            .InfMDFe.Ide.UFFim = 31
            .InfMDFe.Ide.InfMunCarrega.Add(New MDFe.Classes.Informacoes.MDFeInfMunCarrega With {.CMunCarrega = 3550308, .XMunCarrega = "SAO PAULO"})

            .InfMDFe.Emit.CNPJ = "12345678000195"
            .InfMDFe.Emit.IE = "111111111111"
            .InfMDFe.Emit.XNome = "POSTO TESTE LTDA"
            .InfMDFe.Emit.XFant = "POSTO TESTE"
            .InfMDFe.Emit.EnderEmit.XLgr = "RUA UM"
            .InfMDFe.Emit.EnderEmit.Nro = "10"
            .InfMDFe.Emit.EnderEmit.XBairro = "CENTRO"
            .InfMDFe.Emit.EnderEmit.CMun = 3550308
            .InfMDFe.Emit.EnderEmit.XMun = "SAO PAULO"
            .InfMDFe.Emit.EnderEmit.UF = 35
            .InfMDFe.Emit.EnderEmit.CEP = "01001000"

            Dim infRodo As New MDFe.Classes.Informacoes.MDFeRodo()
            infRodo.VeicTracao = New MDFe.Classes.Informacoes.MDFeVeicTracao With {
                .CInt = 7, .Placa = "ABC1D23", .RENAVAM = "12345678901", .Tara = 9000, .UF = 35, .TpRod = 1, .TpCar = 2,
                .Condutor = New List(Of MDFe.Classes.Informacoes.MDFeCondutor) From {
                    New MDFe.Classes.Informacoes.MDFeCondutor With {.CPF = "11144477735", .XNome = "JOSE MOTORISTA"}}
            }
            .InfMDFe.InfModal = New MDFe.Classes.Informacoes.MDFeInfModal With {
                .VersaoModal = MDFe.Classes.Flags.MDFeVersaoModal.Versao300,
                .Modal = infRodo
            }

            .InfMDFe.InfDoc = New MDFe.Classes.Informacoes.MDFeInfDoc
            .InfMDFe.InfDoc.InfMunDescarga = New List(Of MDFe.Classes.Informacoes.MDFeInfMunDescarga)
            Dim infMunDescarga As New MDFe.Classes.Informacoes.MDFeInfMunDescarga With {.CMunDescarga = 3106200, .XMunDescarga = "BELO HORIZONTE"}
            infMunDescarga.InfNFe = New List(Of MDFe.Classes.Informacoes.MDFeInfNFe)
            infMunDescarga.InfNFe.Add(New MDFe.Classes.Informacoes.MDFeInfNFe() With {.ChNFe = ChaveNFe})
            .InfMDFe.InfDoc.InfMunDescarga.Add(infMunDescarga)

            .InfMDFe.Seg = New List(Of MDFe.Classes.Informacoes.MDFeSeg)
            .InfMDFe.prodPred = New MDFe.Classes.Informacoes.prodPred With {.tpCarga = 5, .xProd = "OLEO DIESEL S10", .cEAN = "SEM GTIN", .NCM = "27101921"}
            .InfMDFe.Tot.QNFe = 1
            .InfMDFe.Tot.vCarga = 15000.5D
            .InfMDFe.Tot.QCarga = 12.5D
            .InfMDFe.Tot.CUnid = CInt("2".PadLeft(2, "0"c))
            .InfMDFe.infRespTec = New MDFe.Classes.Informacoes.infRespTec() With {
                .CNPJ = "00000000000000", .email = "suporte@empresa.example", .fone = "0000000000", .xContato = "RESPONSAVEL TECNICO"}
        End With
        Return objNota
    End Function

    ''' <summary>A throwaway self-signed certificate (PFX, password "senha") made with openssl.</summary>
    Private Shared Function CriarCertificado() As String
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "DFe.Testes")
        Directory.CreateDirectory(pasta)
        Dim chave = Path.Combine(pasta, "chave.pem")
        Dim certificado = Path.Combine(pasta, "certificado.pem")
        Dim pfx = Path.Combine(pasta, "certificado.pfx")
        Executar("req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=Teste -keyout """ & chave & """ -out """ & certificado & """")
        Executar("pkcs12 -export -in """ & certificado & """ -inkey """ & chave & """ -out """ & pfx & """ -passout pass:senha" &
                 " -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
        Return pfx
    End Function

    Private Shared Sub Executar(ByVal Argumentos As String)
        Using processo = Process.Start(New ProcessStartInfo("openssl", Argumentos) With {.UseShellExecute = False, .RedirectStandardError = True})
            processo.StandardError.ReadToEnd()
            processo.WaitForExit()
            Assert.Equal(0, processo.ExitCode)
        End Using
    End Sub

    ''' <summary>The schema folder MDFeUtil points at holds a small schema for the manifest: any
    ''' infMDFe content, and the signature required.</summary>
    Private Shared Sub EscreverSchema()
        Dim pasta = Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XSDMDFe")
        Directory.CreateDirectory(pasta)
        File.WriteAllText(Path.Combine(pasta, "mdfe_v3.00.xsd"),
            "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""" & NsMDFe & """ elementFormDefault=""qualified"">" &
            "<xs:element name=""MDFe""><xs:complexType><xs:sequence>" &
            "<xs:element name=""infMDFe""><xs:complexType><xs:sequence><xs:any processContents=""skip"" maxOccurs=""unbounded""/></xs:sequence>" &
            "<xs:anyAttribute processContents=""skip""/></xs:complexType></xs:element>" &
            "<xs:element name=""infMDFeSupl"" minOccurs=""0""><xs:complexType><xs:sequence><xs:any processContents=""skip""/></xs:sequence></xs:complexType></xs:element>" &
            "<xs:any namespace=""http://www.w3.org/2000/09/xmldsig#"" processContents=""skip""/>" &
            "</xs:sequence></xs:complexType></xs:element></xs:schema>")
    End Sub

    ''' <summary>Plays SEFAZ for one call on this machine: answers the SOAP post with the given
    ''' return and keeps the body it received.</summary>
    Private Class SefazDeTeste
        Implements IDisposable

        Private ReadOnly _ouvinte As New HttpListener
        Private ReadOnly _atendimento As Task(Of String)
        Public ReadOnly Url As String

        Public Sub New(ByVal Retorno As String)
            Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
            livre.Start()
            Dim porta As Integer = CType(livre.LocalEndpoint, IPEndPoint).Port
            livre.Stop()
            Url = "http://127.0.0.1:" & porta & "/mdfe/"
            _ouvinte.Prefixes.Add(Url)
            _ouvinte.Start()
            _atendimento = Task.Run(Function()
                                        Dim contexto = _ouvinte.GetContext()
                                        Dim recebido As String
                                        Using leitor As New StreamReader(contexto.Request.InputStream)
                                            recebido = leitor.ReadToEnd()
                                        End Using
                                        Dim resposta = Text.Encoding.UTF8.GetBytes("<soap12:Envelope xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope"">" &
                                                                                   "<soap12:Body><mdfeResult>" & Retorno & "</mdfeResult></soap12:Body></soap12:Envelope>")
                                        contexto.Response.ContentType = "application/soap+xml; charset=utf-8"
                                        contexto.Response.OutputStream.Write(resposta, 0, resposta.Length)
                                        contexto.Response.Close()
                                        Return recebido
                                    End Function)
        End Sub

        Public ReadOnly Property Recebido As String
            Get
                Return _atendimento.Result
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            _ouvinte.Close()
        End Sub
    End Class

End Class
