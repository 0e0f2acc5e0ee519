// Stands in for SEFAZ (a stub, not SEFAZ): the services of the NF-e/NFC-e (layout 4.00), CT-e and
// MDF-e (3.00) authorisers, answered from what they receive and from what they have kept.
// Authorisation checks the XMLDSig signature of each document (with the certificate in its
// KeyInfo) and its access key, then gives a protocol number; receipts, situation, events
// (cancellation, correction letter, recipient manifestation, MDF-e closing and driver),
// voiding (inutilização), distribution (distDFeInt) and download read what was kept.
using System.IO.Compression;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Xml;
using System.Xml.Linq;

/// <summary>The three kinds of document: their namespace, element names and wording.</summary>
sealed class Familia
{
    public string Sigla, Ns, Doc, Inf, Ch, Numero, Versao, DigitoProtocolo, Artigo;
    public XNamespace X => Ns;

    public static readonly Familia NFe = new Familia { Sigla = "NF-e", Ns = "http://www.portalfiscal.inf.br/nfe", Doc = "NFe", Inf = "infNFe", Ch = "chNFe", Numero = "nNF", Versao = "4.00", DigitoProtocolo = "1", Artigo = "a" };
    public static readonly Familia CTe = new Familia { Sigla = "CT-e", Ns = "http://www.portalfiscal.inf.br/cte", Doc = "CTe", Inf = "infCte", Ch = "chCTe", Numero = "nCT", Versao = "3.00", DigitoProtocolo = "3", Artigo = "o" };
    public static readonly Familia MDFe = new Familia { Sigla = "MDF-e", Ns = "http://www.portalfiscal.inf.br/mdfe", Doc = "MDFe", Inf = "infMDFe", Ch = "chMDFe", Numero = "nMDF", Versao = "3.00", DigitoProtocolo = "9", Artigo = "o" };
}

/// <summary>An authorised document and what happened to it since.</summary>
sealed class Documento
{
    public Familia F;
    public string Chave, Xml, NProt, CUF, Emitente, Destinatario, Modelo, Situacao = "autorizado";
    public int Serie;
    public long Numero;
    public XElement Protocolo;
    public List<string> AutXml = new List<string>();
    public List<XElement> Eventos = new List<XElement>();
}

sealed class Sefaz
{
    public const string Soap12 = "http://www.w3.org/2003/05/soap-envelope";
    const string VerAplic = "SEFAZ-STANDIN-1.0";

    readonly Dictionary<string, Documento> _documentos = new Dictionary<string, Documento>();
    readonly Dictionary<string, (List<XElement> Protocolos, string CUF, string TpAmb)> _lotes = new Dictionary<string, (List<XElement>, string, string)>();
    readonly List<(Familia F, string Cnpj, string Modelo, int Serie, long Inicio, long Fim)> _inutilizadas = new List<(Familia, string, string, int, long, long)>();
    readonly Dictionary<string, List<(long Nsu, string Schema, XElement Xml)>> _distribuicao = new Dictionary<string, List<(long, string, XElement)>>();
    long _protocolo, _recibo;

    public string UltimoServico { get; private set; }

    static readonly Dictionary<string, string> Resultados = new Dictionary<string, string>
    {
        ["enviNFe"] = "nfeResultMsg", ["consReciNFe"] = "nfeResultMsg", ["consSitNFe"] = "nfeResultMsg", ["consStatServ"] = "nfeResultMsg",
        ["envEvento"] = "nfeResultMsg", ["inutNFe"] = "nfeResultMsg", ["distDFeInt"] = "nfeDistDFeInteresseResult", ["downloadNFe"] = "nfeDownloadNFResult",
        ["enviCTe"] = "cteRecepcaoLoteResult", ["consReciCTe"] = "cteRetRecepcaoResult", ["consSitCTe"] = "cteConsultaCTResult",
        ["consStatServCte"] = "cteStatusServicoCTResult", ["eventoCTe"] = "cteRecepcaoEventoResult", ["inutCTe"] = "cteInutilizacaoCTResult",
        ["enviMDFe"] = "mdfeRecepcaoLoteResult", ["consReciMDFe"] = "mdfeRetRecepcaoResult", ["consSitMDFe"] = "mdfeConsultaMDFResult",
        ["consStatServMDFe"] = "mdfeStatusServicoMDFResult", ["eventoMDFe"] = "mdfeRecepcaoEventoResult", ["consMDFeNaoEnc"] = "mdfeConsNaoEncResult",
    };

    /// <summary>Reads the SOAP request (header cabecMsg, body dadosMsg with the document) and
    /// returns the SOAP answer: the same header and the result element of the service.</summary>
    public string Responder(string Soap, string ContentType)
    {
        var envelope = new XmlDocument { PreserveWhitespace = true };
        envelope.LoadXml(Soap);
        var body = Filhos(envelope.DocumentElement).First(e => e.LocalName == "Body");
        var header = Filhos(envelope.DocumentElement).FirstOrDefault(e => e.LocalName == "Header");
        var cabecalho = header == null ? null : Filhos(header).FirstOrDefault(e => e.LocalName.EndsWith("CabecMsg"));
        // Body > [operation wrapper >] dadosMsg > document: down to the first element of a layout
        // namespace (not a wsdl one).
        var caminho = new List<XmlElement> { Filhos(body).First() };
        while (!EhDocumento(caminho.Last())) caminho.Add(Filhos(caminho.Last()).First());
        var carga = caminho.Last();
        var dados = caminho.Count > 1 ? caminho[caminho.Count - 2] : carga;

        // The document alone, as it was signed: the envelope's namespaces stay out of its C14N.
        var documento = new XmlDocument { PreserveWhitespace = true };
        documento.LoadXml(carga.OuterXml);
        string servico = documento.DocumentElement.LocalName;
        if (!Resultados.TryGetValue(servico, out string resultado)) throw new InvalidOperationException("Serviço desconhecido: " + servico);
        UltimoServico = servico;

        // The result goes in the service's wsdl namespace: the one of the request's dadosMsg, or
        // else the one of the SOAP action.
        string nsServico = dados != carga && dados.NamespaceURI != "" ? dados.NamespaceURI : NsDaAcao(ContentType);
        string cUF = cabecalho == null ? null : Filhos(cabecalho).FirstOrDefault(e => e.LocalName == "cUF")?.InnerText;

        XElement retorno;
        lock (this) retorno = Atender(documento, cUF);

        XNamespace soap = Soap12;
        var conteudo = new XElement(XNamespace.Get(nsServico) + resultado, retorno);
        // A wrapped request (operation element around dadosMsg) gets the operation's Response wrapper.
        if (caminho.Count > 2) conteudo = new XElement(XNamespace.Get(caminho[0].NamespaceURI) + (caminho[0].LocalName + "Response"), conteudo);
        var resposta = new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap12", Soap12),
            cabecalho == null ? null : new XElement(soap + "Header", XElement.Parse(cabecalho.OuterXml)),
            new XElement(soap + "Body", conteudo));
        return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + resposta.ToString(SaveOptions.DisableFormatting);
    }

    static bool EhDocumento(XmlElement E) =>
        E.NamespaceURI.StartsWith("http://www.portalfiscal.inf.br/") && !E.NamespaceURI.Contains("/wsdl/") || !E.HasChildNodes || Filhos(E).FirstOrDefault() == null;

    static string NsDaAcao(string ContentType)
    {
        int i = (ContentType ?? "").IndexOf("action=\"");
        if (i < 0) return "";
        string acao = ContentType.Substring(i + 8).Split('"')[0];
        return acao.Substring(0, acao.LastIndexOf('/'));
    }

    XElement Atender(XmlDocument Documento, string CUFCabecalho)
    {
        var raiz = Documento.DocumentElement;
        var x = XElement.Parse(raiz.OuterXml);
        Familia f = raiz.NamespaceURI == Familia.CTe.Ns ? Familia.CTe : raiz.NamespaceURI == Familia.MDFe.Ns ? Familia.MDFe : Familia.NFe;
        switch (raiz.LocalName)
        {
            case "enviNFe": case "enviCTe": case "enviMDFe": return Lote(f, raiz, x);
            case "consReciNFe": case "consReciCTe": case "consReciMDFe": return Recibo(f, x);
            case "consSitNFe": case "consSitCTe": case "consSitMDFe": return Situacao(f, x);
            case "consStatServ": case "consStatServCte": case "consStatServMDFe": return Status(f, x, V(x, "cUF") ?? CUFCabecalho);
            case "envEvento": return LoteDeEventos(x, raiz);
            case "eventoCTe": case "eventoMDFe": return E(f, "retEvento" + f.Doc, new XAttribute("versao", f.Versao), Evento(f, raiz));
            case "inutNFe": case "inutCTe": return Inutilizar(f, raiz, x);
            case "distDFeInt": return Distribuir(x);
            case "downloadNFe": return Baixar(x);
            default: return NaoEncerrados(x, CUFCabecalho);
        }
    }

    // ---- Authorisation ------------------------------------------------------------------------

    /// <summary>enviNFe / enviCTe / enviMDFe: each document is authorised or refused. A synchronous
    /// NF-e batch (indSinc 1) answers with the protocol; any other batch gets a receipt to ask
    /// for in consReci.</summary>
    XElement Lote(Familia f, XmlElement Raiz, XElement x)
    {
        var protocolos = Filhos(Raiz).Where(e => e.LocalName == f.Doc).Select(d => Autorizar(f, d)).ToList();
        var primeiro = x.Elements(f.X + f.Doc).FirstOrDefault();
        string cUF = primeiro == null ? "" : V(primeiro, "cUF"), tpAmb = primeiro == null ? "" : V(primeiro, "tpAmb");
        // Only an empty batch gets cStat 225 here. The batch and its documents are never validated
        // against the layout schemas, whereas SEFAZ refuses a batch whose XML fails its schema.
        if (protocolos.Count == 0)
        {
            return E(f, f == Familia.NFe ? "retEnviNFe" : "retEnvi" + f.Doc.Replace("CTe", "Cte"), new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb),
                E(f, "verAplic", VerAplic), E(f, "cStat", "225"), E(f, "xMotivo", "Rejeição: Falha no Schema XML do lote"));
        }
        if (f == Familia.NFe)
        {
            object item;
            // With indSinc 1, every NF-e of the batch still goes through Autorizar and is kept
            // when authorised, but only the first protocol is returned. SEFAZ instead refuses a
            // synchronous batch that holds more than one NF-e.
            if (V(x, "indSinc") == "1")
            {
                item = protocolos[0];
            }
            else
            {
                string nRec = NovoRecibo(f, cUF, protocolos, tpAmb);
                item = E(f, "infRec", E(f, "nRec", nRec), E(f, "tMed", "1"));
            }
            bool sincrono = V(x, "indSinc") == "1";
            return E(f, "retEnviNFe", new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb), E(f, "verAplic", VerAplic),
                E(f, "cStat", sincrono ? "104" : "103"), E(f, "xMotivo", sincrono ? "Lote processado" : "Lote recebido com sucesso"),
                E(f, "cUF", cUF), E(f, "dhRecbto", Agora()), item);
        }
        string recibo = NovoRecibo(f, cUF, protocolos, tpAmb);
        return E(f, f == Familia.CTe ? "retEnviCte" : "retEnviMDFe", new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb), E(f, "cUF", cUF),
            E(f, "verAplic", VerAplic), E(f, "cStat", "103"), E(f, "xMotivo", "Lote recebido com sucesso"),
            E(f, "infRec", E(f, "nRec", recibo), E(f, "dhRecbto", Agora()), E(f, "tMed", "1")));
    }

    string NovoRecibo(Familia f, string CUF, List<XElement> Protocolos, string TpAmb)
    {
        string nRec = CUF.PadLeft(2, '0') + f.DigitoProtocolo + (++_recibo).ToString("D12");
        _lotes[nRec] = (Protocolos, CUF, TpAmb);
        return nRec;
    }

    /// <summary>One document of a batch: signature, access key, duplicity and voided numbers
    /// are checked; then it is kept with a new protocol number.</summary>
    XElement Autorizar(Familia f, XmlElement Doc)
    {
        var d = XElement.Parse(Doc.OuterXml);
        var inf = d.Element(f.X + f.Inf);
        var ide = inf?.Element(f.X + "ide");
        string chave = ((string)inf?.Attribute("Id") ?? "").Replace(f.Doc, "");
        string tpAmb = V(ide, "tpAmb"), digVal = V(d, "DigestValue");
        string emitente = V(inf?.Element(f.X + "emit"), "CNPJ") ?? V(inf?.Element(f.X + "emit"), "CPF");

        string motivo = ConferirAssinatura(Doc, f.Inf);
        if (motivo != null) return Protocolo(f, chave, tpAmb, "297", motivo, null, digVal);
        if (!ChaveConfere(chave, V(ide, "cUF"), emitente, V(ide, "mod"), V(ide, "serie"), V(ide, f.Numero), V(ide, "tpEmis")))
        {
            return Protocolo(f, chave, tpAmb, "502", "Rejeição: Erro na Chave de Acesso - Campo Id não corresponde à concatenação dos campos correspondentes", null, digVal);
        }
        if (_documentos.TryGetValue(chave, out var existente))
        {
            return Protocolo(f, chave, tpAmb, "204", "Rejeição: Duplicidade de " + f.Sigla + " [nProt:" + existente.NProt + "]", null, digVal);
        }
        int serie = int.Parse(V(ide, "serie"));
        long numero = long.Parse(V(ide, f.Numero));
        if (_inutilizadas.Any(i => i.F == f && i.Cnpj == emitente && i.Modelo == V(ide, "mod") && i.Serie == serie && numero >= i.Inicio && numero <= i.Fim))
        {
            return Protocolo(f, chave, tpAmb, "206", "Rejeição: " + f.Sigla + " já está inutilizad" + f.Artigo + " na Base de dados da SEFAZ", null, digVal);
        }

        string nProt = NovoProtocolo(f, V(ide, "cUF"), tpAmb);
        var protocolo = Protocolo(f, chave, tpAmb, "100", "Autorizado o uso d" + f.Artigo + " " + f.Sigla, nProt, digVal);
        var dest = inf.Element(f.X + "dest");
        var documento = new Documento
        {
            F = f, Chave = chave, Xml = Doc.OuterXml, NProt = nProt, CUF = V(ide, "cUF"), Emitente = emitente, Modelo = V(ide, "mod"),
            Serie = serie, Numero = numero, Protocolo = protocolo, Destinatario = dest == null ? null : V(dest, "CNPJ") ?? V(dest, "CPF"),
            AutXml = inf.Elements(f.X + "autXML").Select(a => V(a, "CNPJ") ?? V(a, "CPF")).ToList()
        };
        _documentos[chave] = documento;

        // NF-e distribution: the recipient and those allowed to see the XML get its summary.
        if (f == Familia.NFe)
        {
            foreach (string interessado in documento.AutXml.Append(documento.Destinatario).Where(i => i != null).Distinct())
            {
                Disponibilizar(interessado, "resNFe_v1.00.xsd", ResumoNFe(documento, d));
            }
        }
        return protocolo;
    }

    XElement Protocolo(Familia f, string Chave, string TpAmb, string CStat, string XMotivo, string NProt, string DigVal)
    {
        return E(f, "prot" + f.Doc, new XAttribute("versao", f.Versao),
            E(f, "infProt", NProt == null ? null : new XAttribute("Id", "ID" + NProt), E(f, "tpAmb", TpAmb), E(f, "verAplic", VerAplic),
                E(f, f.Ch, Chave), E(f, "dhRecbto", Agora()), NProt == null ? null : E(f, "nProt", NProt),
                DigVal == null ? null : E(f, "digVal", DigVal), E(f, "cStat", CStat), E(f, "xMotivo", XMotivo)));
    }

    string NovoProtocolo(Familia f, string CUF, string TpAmb) =>
        f.DigitoProtocolo + (CUF ?? "").PadLeft(2, '0') + DateTime.Now.ToString("yy") + (++_protocolo).ToString("D10");

    /// <summary>The XMLDSig of the element Inf inside Pai, checked with the certificate it carries;
    /// null when it holds, else the reason for refusal (cStat 297).</summary>
    static string ConferirAssinatura(XmlElement Pai, string Inf)
    {
        var inf = Filhos(Pai).FirstOrDefault(e => e.LocalName == Inf);
        var assinatura = Filhos(Pai).FirstOrDefault(e => e.LocalName == "Signature" && e.NamespaceURI == SignedXml.XmlDsigNamespaceUrl);
        if (inf == null || assinatura == null) return "Rejeição: Assinatura difere do calculado (documento sem assinatura)";
        try
        {
            var conferencia = new SignedXml(Pai.OwnerDocument);
            conferencia.LoadXml(assinatura);
            if (conferencia.SignedInfo.References.Count != 1 || ((Reference)conferencia.SignedInfo.References[0]).Uri != "#" + inf.GetAttribute("Id"))
            {
                return "Rejeição: Assinatura difere do calculado (a referência não é o " + Inf + ")";
            }
            var certificado = assinatura.GetElementsByTagName("X509Certificate", SignedXml.XmlDsigNamespaceUrl);
            if (certificado.Count == 0) return "Rejeição: Certificado Assinatura inexistente";
            var x509 = X509CertificateLoader.LoadCertificate(Convert.FromBase64String(certificado[0].InnerText));
            // With verifySignatureOnly true, CheckSignature checks only the signature against the
            // key of the certificate the document carries. The certificate's chain, validity dates
            // and holder are not checked, while SEFAZ also refuses a certificate that is expired,
            // outside ICP-Brasil or whose CNPJ base differs from the issuer's.
            return conferencia.CheckSignature(x509, true) ? null : "Rejeição: Assinatura difere do calculado";
        }
        catch (Exception ex)
        {
            return "Rejeição: Assinatura difere do calculado (" + ex.Message + ")";
        }
    }

    /// <summary>The key is cUF, AAMM, CNPJ, model, series, number, emission type, code and the
    /// modulo 11 digit: its fields must be those of the document.</summary>
    static bool ChaveConfere(string Chave, string CUF, string Cnpj, string Modelo, string Serie, string Numero, string TpEmis)
    {
        if (Chave.Length != 44 || !Chave.All(char.IsDigit) || Cnpj == null || Serie == null || Numero == null) return false;
        // The four digits after cUF (year and month) and the code after tpEmis are compared with
        // nothing. A key whose year and month differ from the emission date passes here, though
        // SEFAZ refuses it.
        return Chave.Substring(0, 2) == CUF && Chave.Substring(6, 14) == Cnpj.PadLeft(14, '0') && Chave.Substring(20, 2) == Modelo
            && long.Parse(Chave.Substring(22, 3)) == long.Parse(Serie) && long.Parse(Chave.Substring(25, 9)) == long.Parse(Numero)
            && Chave.Substring(34, 1) == TpEmis && Digito(Chave.Substring(0, 43)) == Chave[43] - '0';
    }

    static int Digito(string Base)
    {
        int soma = 0, peso = 2;
        for (int i = Base.Length - 1; i >= 0; i--)
        {
            soma += (Base[i] - '0') * peso;
            peso = peso == 9 ? 2 : peso + 1;
        }
        int resto = soma % 11;
        return resto < 2 ? 0 : 11 - resto;
    }

    // ---- Queries ------------------------------------------------------------------------------

    XElement Recibo(Familia f, XElement x)
    {
        string nRec = V(x, "nRec"), tpAmb = V(x, "tpAmb");
        string nome = "retConsReci" + (f == Familia.NFe ? "NFe" : f.Doc);
        if (!_lotes.TryGetValue(nRec ?? "", out var lote))
        {
            return E(f, nome, new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb), E(f, "verAplic", VerAplic), E(f, "nRec", nRec),
                E(f, "cStat", "106"), E(f, "xMotivo", "Lote não localizado"), E(f, "cUF", nRec == null || nRec.Length < 2 ? "" : nRec.Substring(0, 2)));
        }
        // A batch is processed in Lote as soon as it arrives, so a kept receipt always answers 104
        // with all of its protocols. SEFAZ can still answer that the batch is being processed.
        return E(f, nome, new XAttribute("versao", f.Versao), E(f, "tpAmb", lote.TpAmb), E(f, "verAplic", VerAplic), E(f, "nRec", nRec),
            E(f, "cStat", "104"), E(f, "xMotivo", "Lote processado"), E(f, "cUF", lote.CUF),
            f == Familia.NFe ? E(f, "dhRecbto", Agora()) : null, lote.Protocolos);
    }

    XElement Situacao(Familia f, XElement x)
    {
        string chave = V(x, f.Ch), tpAmb = V(x, "tpAmb");
        string nome = "retConsSit" + f.Doc;
        string cUF = chave != null && chave.Length >= 2 ? chave.Substring(0, 2) : "";
        if (!_documentos.TryGetValue(chave ?? "", out var d) || d.F != f)
        {
            return E(f, nome, new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb), E(f, "verAplic", VerAplic), E(f, "cStat", "217"),
                E(f, "xMotivo", "Rejeição: " + f.Sigla + " não consta na base de dados da SEFAZ"), E(f, "cUF", cUF),
                f == Familia.NFe ? E(f, "dhRecbto", Agora()) : null, f == Familia.NFe ? E(f, "chNFe", chave) : null);
        }
        string cStat = d.Situacao == "cancelado" ? "101" : d.Situacao == "encerrado" ? "132" : "100";
        string xMotivo = d.Situacao == "cancelado" ? "Cancelamento de " + f.Sigla + " homologado"
            : d.Situacao == "encerrado" ? "Encerramento de MDF-e homologado" : "Autorizado o uso d" + f.Artigo + " " + f.Sigla;
        return E(f, nome, new XAttribute("versao", f.Versao), E(f, "tpAmb", tpAmb), E(f, "verAplic", VerAplic), E(f, "cStat", cStat),
            E(f, "xMotivo", xMotivo), E(f, "cUF", d.CUF), f == Familia.NFe ? E(f, "dhRecbto", Agora()) : null,
            f == Familia.NFe ? E(f, "chNFe", chave) : null, d.Protocolo, d.Eventos);
    }

    XElement Status(Familia f, XElement x, string CUF)
    {
        string nome = f == Familia.NFe ? "retConsStatServ" : f == Familia.CTe ? "retConsStatServCte" : "retConsStatServMDFe";
        // This always answers cStat 107 with a fixed tMed of 1. The stub never reports the service
        // as stopped, as SEFAZ does with cStat 108 or 109.
        return E(f, nome, new XAttribute("versao", f.Versao), E(f, "tpAmb", V(x, "tpAmb")), E(f, "verAplic", VerAplic), E(f, "cStat", "107"),
            E(f, "xMotivo", "Serviço em Operação"), E(f, "cUF", CUF), E(f, "dhRecbto", Agora()), E(f, "tMed", "1"));
    }

    /// <summary>The MDF-e of an issuer that are authorised and neither closed nor cancelled.</summary>
    XElement NaoEncerrados(XElement x, string CUF)
    {
        var f = Familia.MDFe;
        string emitente = V(x, "CNPJ") ?? V(x, "CPF");
        var abertos = _documentos.Values.Where(d => d.F == f && d.Emitente == emitente && d.Situacao == "autorizado").ToList();
        return E(f, "retConsMDFeNaoEnc", new XAttribute("versao", f.Versao), E(f, "tpAmb", V(x, "tpAmb")), E(f, "verAplic", VerAplic),
            E(f, "cStat", abertos.Count > 0 ? "111" : "112"),
            E(f, "xMotivo", "Consulta não encerrados " + (abertos.Count > 0 ? "localizou" : "não localizou") + " MDF-e nessa situação"),
            E(f, "cUF", CUF ?? ""), abertos.Select(d => E(f, "infMDFe", E(f, "chMDFe", d.Chave), E(f, "nProt", d.NProt))));
    }

    // ---- Events -------------------------------------------------------------------------------

    XElement LoteDeEventos(XElement x, XmlElement Raiz)
    {
        var f = Familia.NFe;
        var eventos = Filhos(Raiz).Where(e => e.LocalName == "evento").ToList();
        var primeiro = x.Element(f.X + "evento")?.Element(f.X + "infEvento");
        return E(f, "retEnvEvento", new XAttribute("versao", "1.00"), E(f, "idLote", V(x, "idLote")), E(f, "tpAmb", V(primeiro, "tpAmb")),
            E(f, "verAplic", VerAplic), E(f, "cOrgao", V(primeiro, "cOrgao")), E(f, "cStat", "128"), E(f, "xMotivo", "Lote de Evento Processado"),
            eventos.Select(e => E(f, "retEvento", new XAttribute("versao", "1.00"), Evento(f, e))));
    }

    /// <summary>One event on a kept document: its infEvento answer (cStat 135 when registered).
    /// Cancelling asks for the authorisation protocol; a cancelled document takes no more events.</summary>
    XElement Evento(Familia f, XmlElement Evento)
    {
        var ev = XElement.Parse(Evento.OuterXml);
        var inf = ev.Element(f.X + "infEvento");
        string chave = V(inf, f.Ch), tipo = V(inf, "tpEvento"), sequencia = V(inf, "nSeqEvento");
        string autor = V(inf, "CNPJ") ?? V(inf, "CPF");
        string descricao = V(inf.Element(f.X + "detEvento"), "descEvento") ?? tipo;

        string cStat = "135", xMotivo = "Evento registrado e vinculado a " + f.Sigla;
        string motivo = ConferirAssinatura(Evento, "infEvento");
        _documentos.TryGetValue(chave ?? "", out var d);
        string nProtInformado = inf.Element(f.X + "detEvento")?.Descendants().FirstOrDefault(e => e.Name.LocalName == "nProt")?.Value;
        // No deadline is checked, so a cancellation is registered however long after authorisation
        // it comes. SEFAZ refuses an NF-e cancellation sent after the legal time limit.
        if (motivo != null) { cStat = "297"; xMotivo = motivo; }
        else if (d == null || d.F != f) { cStat = "217"; xMotivo = "Rejeição: " + f.Sigla + " não consta na base de dados da SEFAZ"; }
        else if (d.Eventos.Any(p => V(p, "tpEvento") == tipo && V(p, "nSeqEvento") == sequencia)) { cStat = "573"; xMotivo = "Rejeição: Duplicidade de Evento"; }
        else if (d.Situacao == "cancelado") { cStat = "218"; xMotivo = "Rejeição: " + f.Sigla + " já está cancelad" + f.Artigo + " na base de dados da SEFAZ"; }
        else if (!Suportado(f, tipo)) { cStat = "490"; xMotivo = "Rejeição: Tipo de evento não suportado pelo autorizador"; }
        else if ((tipo == "110111" || tipo == "110112") && nProtInformado != d.NProt) { cStat = "222"; xMotivo = "Rejeição: Protocolo de Autorização de Uso difere do cadastrado"; }
        else if (d.Situacao == "encerrado" && f == Familia.MDFe) { cStat = "609"; xMotivo = "Rejeição: MDF-e já está encerrado"; }

        string nProt = cStat == "135" ? NovoProtocolo(f, d.CUF, V(inf, "tpAmb")) : null;
        var retorno = E(f, "infEvento", nProt == null ? null : new XAttribute("Id", "ID" + nProt), E(f, "tpAmb", V(inf, "tpAmb")), E(f, "verAplic", VerAplic),
            E(f, "cOrgao", V(inf, "cOrgao")), E(f, "cStat", cStat), E(f, "xMotivo", xMotivo), E(f, f.Ch, chave), E(f, "tpEvento", tipo),
            E(f, "xEvento", descricao), E(f, "nSeqEvento", sequencia), E(f, "dhRegEvento", Agora()), nProt == null ? null : E(f, "nProt", nProt));
        if (nProt == null) return retorno;

        if (tipo == "110111" || (tipo == "110112" && f == Familia.NFe)) d.Situacao = "cancelado";
        if (tipo == "110112" && f == Familia.MDFe) d.Situacao = "encerrado";
        string versao = f == Familia.NFe ? "1.00" : f.Versao;
        var proc = E(f, "procEvento" + f.Doc, new XAttribute("versao", versao), ev,
            E(f, f == Familia.NFe ? "retEvento" : "retEvento" + f.Doc, new XAttribute("versao", versao), new XElement(retorno)));
        d.Eventos.Add(proc);

        if (f == Familia.NFe)
        {
            // The recipient learns of the issuer's events; a recipient who acknowledges the
            // operation may then have the whole NF-e.
            if (autor != d.Destinatario && d.Destinatario != null)
            {
                Disponibilizar(d.Destinatario, "resEvento_v1.00.xsd", E(f, "resEvento", new XAttribute("versao", "1.00"), E(f, "cOrgao", V(inf, "cOrgao")),
                    E(f, autor != null && autor.Length == 11 ? "CPF" : "CNPJ", autor), E(f, "chNFe", chave), E(f, "dhEvento", V(inf, "dhEvento")),
                    E(f, "tpEvento", tipo), E(f, "nSeqEvento", sequencia), E(f, "xEvento", descricao), E(f, "dhRecbto", Agora()), E(f, "nProt", nProt)));
            }
            if (autor == d.Destinatario && (tipo == "210200" || tipo == "210210"))
            {
                Disponibilizar(autor, "procNFe_v1.00.xsd", Processada(d));
            }
        }
        return retorno;
    }

    static bool Suportado(Familia f, string Tipo) =>
        f == Familia.NFe ? new[] { "110110", "110111", "110112", "210200", "210210", "210220", "210240" }.Contains(Tipo)
        : f == Familia.CTe ? new[] { "110110", "110111" }.Contains(Tipo)
        : new[] { "110111", "110112", "110114" }.Contains(Tipo);

    // ---- Voiding ------------------------------------------------------------------------------

    /// <summary>inutNFe / inutCTe: the Id is "ID" + cUF + year + CNPJ + model + series (3) + first and
    /// last number (9 each); no number of the range may be authorised or voided already.</summary>
    XElement Inutilizar(Familia f, XmlElement Raiz, XElement x)
    {
        var inf = x.Element(f.X + "infInut");
        string n = f == Familia.NFe ? "nNF" : "nCT";
        string cUF = V(inf, "cUF"), ano = V(inf, "ano"), cnpj = V(inf, "CNPJ"), modelo = V(inf, "mod"), serie = V(inf, "serie");
        string ini = V(inf, n + "Ini"), fim = V(inf, n + "Fin");
        string esperado = "ID" + cUF + ano + cnpj + modelo + (serie ?? "").PadLeft(3, '0') + (ini ?? "").PadLeft(9, '0') + (fim ?? "").PadLeft(9, '0');

        string cStat = "102", xMotivo = "Inutilização de número homologado";
        string motivo = ConferirAssinatura(Raiz, "infInut");
        if (motivo != null) { cStat = "297"; xMotivo = motivo; }
        else if ((string)inf.Attribute("Id") != esperado) { cStat = "215"; xMotivo = "Rejeição: Falha no schema XML: o Id do pedido deveria ser " + esperado; }
        else
        {
            int s = int.Parse(serie);
            long i = long.Parse(ini), u = long.Parse(fim);
            if (_documentos.Values.Any(d => d.F == f && d.Emitente == cnpj && d.Modelo == modelo && d.Serie == s && d.Numero >= i && d.Numero <= u))
            {
                cStat = "241"; xMotivo = "Rejeição: Um número da faixa já foi utilizado";
            }
            else if (_inutilizadas.Any(v => v.F == f && v.Cnpj == cnpj && v.Modelo == modelo && v.Serie == s && v.Inicio <= u && i <= v.Fim))
            {
                cStat = "256"; xMotivo = "Rejeição: Um" + (f.Artigo == "a" ? "a" : "") + " " + f.Sigla + " da faixa já está inutilizad" + f.Artigo + " na Base de dados da SEFAZ";
            }
            else
            {
                _inutilizadas.Add((f, cnpj, modelo, s, i, u));
            }
        }
        string nProt = cStat == "102" ? NovoProtocolo(f, cUF, V(inf, "tpAmb")) : null;
        return E(f, "retInut" + f.Doc, new XAttribute("versao", f.Versao), E(f, "infInut", nProt == null ? null : new XAttribute("Id", "ID" + nProt),
            E(f, "tpAmb", V(inf, "tpAmb")), E(f, "verAplic", VerAplic), E(f, "cStat", cStat), E(f, "xMotivo", xMotivo), E(f, "cUF", cUF),
            E(f, "ano", ano), E(f, "CNPJ", cnpj), E(f, "mod", modelo), E(f, "serie", serie), E(f, n + "Ini", ini), E(f, n + "Fin", fim),
            E(f, "dhRecbto", Agora()), nProt == null ? null : E(f, "nProt", nProt)));
    }

    // ---- Distribution and download (NF-e) ------------------------------------------------------

    void Disponibilizar(string Interessado, string Schema, XElement Xml)
    {
        if (!_distribuicao.TryGetValue(Interessado, out var lista)) _distribuicao[Interessado] = lista = new List<(long, string, XElement)>();
        lista.Add((lista.Count + 1, Schema, Xml));
    }

    /// <summary>distDFeInt: the documents kept for the CNPJ/CPF after ultNSU (up to 50), or the one
    /// with the NSU asked for, each gzipped in a docZip.</summary>
    XElement Distribuir(XElement x)
    {
        var f = Familia.NFe;
        string interessado = V(x, "CNPJ") ?? V(x, "CPF");
        var lista = _distribuicao.TryGetValue(interessado ?? "", out var l) ? l : new List<(long Nsu, string Schema, XElement Xml)>();
        string ult = V(x.Element(f.X + "distNSU"), "ultNSU"), nsu = V(x.Element(f.X + "consNSU"), "NSU");
        // Queries are never limited in rate. SEFAZ answers improper use (cStat 656) to a caller
        // that repeats distribution queries too soon, which this stub never does.
        var achados = ult != null ? lista.Where(d => d.Nsu > long.Parse(ult)).Take(50).ToList() : lista.Where(d => d.Nsu == long.Parse(nsu ?? "-1")).ToList();
        long ultimo = achados.Count > 0 ? achados.Last().Nsu : long.Parse(ult ?? nsu ?? "0");
        return E(f, "retDistDFeInt", new XAttribute("versao", "1.01"), E(f, "tpAmb", V(x, "tpAmb")), E(f, "verAplic", VerAplic),
            E(f, "cStat", achados.Count > 0 ? "138" : "137"), E(f, "xMotivo", achados.Count > 0 ? "Documento localizado" : "Nenhum documento localizado"),
            E(f, "dhResp", Agora()), E(f, "ultNSU", ultimo.ToString("D15")), E(f, "maxNSU", (lista.Count > 0 ? lista.Last().Nsu : 0).ToString("D15")),
            achados.Count == 0 ? null : E(f, "loteDistDFeInt", achados.Select(a => E(f, "docZip", new XAttribute("NSU", a.Nsu.ToString("D15")),
                new XAttribute("schema", a.Schema), Convert.ToBase64String(Gzip(a.Xml.ToString(SaveOptions.DisableFormatting)))))));
    }

    /// <summary>downloadNFe: the whole nfeProc of each key, for its issuer, recipient or those
    /// allowed to see the XML.</summary>
    XElement Baixar(XElement x)
    {
        var f = Familia.NFe;
        string cnpj = V(x, "CNPJ");
        var notas = x.Elements(f.X + "chNFe").Select(c => c.Value).Select(chave =>
        {
            bool permitido = _documentos.TryGetValue(chave, out var d) && d.F == f && (d.Emitente == cnpj || d.Destinatario == cnpj || d.AutXml.Contains(cnpj));
            return permitido
                ? E(f, "retNFe", E(f, "chNFe", chave), E(f, "cStat", "140"), E(f, "xMotivo", "Download disponibilizado"), E(f, "procNFe", Processada(d)))
                : E(f, "retNFe", E(f, "chNFe", chave), E(f, "cStat", "217"), E(f, "xMotivo", "Rejeição: NF-e não consta na base de dados da SEFAZ"));
        });
        return E(f, "retDownloadNFe", new XAttribute("versao", "1.00"), E(f, "tpAmb", V(x, "tpAmb")), E(f, "verAplic", VerAplic),
            E(f, "cStat", "139"), E(f, "xMotivo", "Pedido de Download processado"), E(f, "dhResp", Agora()), notas);
    }

    static XElement Processada(Documento d) =>
        E(d.F, "nfeProc", new XAttribute("versao", d.F.Versao), XElement.Parse(d.Xml), d.Protocolo);

    static XElement ResumoNFe(Documento d, XElement Nota)
    {
        var f = d.F;
        var inf = Nota.Element(f.X + f.Inf);
        var emit = inf.Element(f.X + "emit");
        return E(f, "resNFe", new XAttribute("versao", "1.00"), E(f, "chNFe", d.Chave), E(f, d.Emitente.Length == 11 ? "CPF" : "CNPJ", d.Emitente),
            E(f, "xNome", V(emit, "xNome")), E(f, "IE", V(emit, "IE")), E(f, "dhEmi", V(inf.Element(f.X + "ide"), "dhEmi")),
            E(f, "tpNF", V(inf.Element(f.X + "ide"), "tpNF")), E(f, "vNF", V(inf.Element(f.X + "total"), "vNF")), E(f, "digVal", V(Nota, "DigestValue")),
            E(f, "dhRecbto", V(d.Protocolo, "dhRecbto")), E(f, "nProt", d.NProt), E(f, "cSitNFe", "1"));
    }

    // ---- Helpers ------------------------------------------------------------------------------

    static XElement E(Familia f, string Nome, params object[] Conteudo) => new XElement(f.X + Nome, Conteudo);

    /// <summary>The text of the first element named Nome at or under E (any namespace).</summary>
    static string V(XElement E, string Nome) => E?.DescendantsAndSelf().FirstOrDefault(d => d.Name.LocalName == Nome)?.Value;

    static IEnumerable<XmlElement> Filhos(XmlNode No) => No.ChildNodes.OfType<XmlElement>();

    static string Agora() => DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz");

    static byte[] Gzip(string Texto)
    {
        using var saida = new MemoryStream();
        using (var gz = new GZipStream(saida, CompressionLevel.Optimal)) gz.Write(Encoding.UTF8.GetBytes(Texto));
        return saida.ToArray();
    }
}
