// Stands in for the fiscal-document library: the MDF-e document classes. They serialize
// (XmlSerializer) to the elements of SEFAZ's MDF-e layout 3.00 (road modal included), namespace
// http://www.portalfiscal.inf.br/mdfe. Only the fields the callers fill or read are mapped.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using DFe.Classes.Entidades;
using DFe.Classes.Flags;
using MDFe.Classes.Flags;
using MDFe.Classes.Informacoes.Identificacao;

namespace MDFe.Classes
{
    /// <summary>
    /// Describes an MDF-e as classes that XmlSerializer writes to the layout 3.00 elements. MDFe
    /// holds infMDFe (ide, emit, modal, documents, insurance, totals), the QR-code supplement and
    /// the signature element. Fixed-format values go through Proxy properties, which the serializer
    /// uses in place of the typed property beside them, which it ignores. These write codes
    /// zero-padded (D2, D8), decimals in invariant culture, and dhEmi as yyyy-MM-ddTHH:mm:sszzz.
    /// ChaveDeAcesso builds the 44-digit key from the ide fields and appends its modulo-11 digit.
    /// </summary>
    internal static class Leiaute
    {
        public const string Ns = "http://www.portalfiscal.inf.br/mdfe";
        public const string NsAssinatura = "http://www.w3.org/2000/09/xmldsig#";
        public const string Versao = "3.00";
        public const string FormatoDataHora = "yyyy-MM-ddTHH:mm:sszzz";

        public static string DataHora(DateTime valor) => valor.ToString(FormatoDataHora, CultureInfo.InvariantCulture);
        public static string Decimal(decimal valor, string formato) => valor.ToString(formato, CultureInfo.InvariantCulture);
        public static decimal Decimal(string valor) => decimal.Parse(valor, CultureInfo.InvariantCulture);
    }
}

namespace MDFe.Classes.Flags
{
    public enum MDFeIdentificacaoProcessoEmissao
    {
        [XmlEnum("0")] EmissaoComAplicativoContribuinte = 0
    }

    public enum MDFeVersaoModal
    {
        [XmlEnum("3.00")] Versao300
    }

    public enum MDFeTipoEvento
    {
        [XmlEnum("110111")] Cancelamento = 110111,
        [XmlEnum("110112")] Encerramento = 110112,
        [XmlEnum("110114")] InclusaoDeCondutor = 110114
    }
}

namespace MDFe.Classes.Informacoes.Identificacao
{
    /// <summary>ide: identification of the manifest.</summary>
    public class MDFeIde
    {
        private string _dhEmi;

        [XmlIgnore] public Estado CUF { get; set; }
        [XmlElement("cUF")] public int ProxyCUF { get => (int)CUF; set => CUF = (Estado)value; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("tpEmit")] public int TpEmit { get; set; }
        [XmlElement("mod")] public ModeloDocumento Mod { get; set; } = ModeloDocumento.MDFe;
        [XmlElement("serie")] public int Serie { get; set; }
        [XmlElement("nMDF")] public long NMDF { get; set; }
        [XmlIgnore] public long CMDF { get; set; }
        [XmlElement("cMDF")] public string ProxyCMDF { get => CMDF.ToString("D8"); set => CMDF = long.Parse(value); }
        [XmlElement("cDV")] public int CDV { get; set; }
        [XmlElement("modal")] public int Modal { get; set; }
        [XmlIgnore]
        public DateTime DhEmi
        {
            get => _dhEmi == null ? default(DateTime) : DateTimeOffset.Parse(_dhEmi, CultureInfo.InvariantCulture).DateTime;
            set => _dhEmi = Leiaute.DataHora(value);
        }
        [XmlElement("dhEmi")] public string ProxyDhEmi { get => _dhEmi; set => _dhEmi = value; }
        [XmlElement("tpEmis")] public int TpEmis { get; set; }
        [XmlElement("procEmi")] public MDFeIdentificacaoProcessoEmissao ProcEmi { get; set; }
        [XmlElement("verProc")] public string VerProc { get; set; }
        [XmlElement("UFIni")] public Estado UFIni { get; set; }
        [XmlElement("UFFim")] public Estado UFFim { get; set; }
        [XmlElement("infMunCarrega")] public List<Informacoes.MDFeInfMunCarrega> InfMunCarrega { get; set; } = new List<Informacoes.MDFeInfMunCarrega>();
        [XmlElement("infPercurso")] public List<Informacoes.MDFeInfPercurso> InfPercurso { get; set; } = new List<Informacoes.MDFeInfPercurso>();
    }
}

namespace MDFe.Classes.Informacoes
{
    [XmlRoot("MDFe", Namespace = Leiaute.Ns)]
    public class MDFe
    {
        [XmlElement("infMDFe")] public MDFeInfMDFe InfMDFe { get; set; } = new MDFeInfMDFe();
        [XmlElement("infMDFeSupl")] public MDFeInfMDFeSupl InfMDFeSupl { get; set; }
        [XmlAnyElement("Signature", Namespace = Leiaute.NsAssinatura)] public XmlElement Signature { get; set; }
    }

    public class MDFeInfMDFeSupl
    {
        [XmlElement("qrCodMDFe")] public string QrCodMDFe { get; set; }
    }

    public class MDFeInfMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        /// <summary>"MDFe" followed by the 44-digit access key; set when the document is signed.</summary>
        [XmlAttribute("Id")] public string Id { get; set; }
        [XmlElement("ide")] public MDFeIde Ide { get; set; } = new MDFeIde();
        [XmlElement("emit")] public MDFeEmit Emit { get; set; } = new MDFeEmit();
        [XmlElement("infModal")] public MDFeInfModal InfModal { get; set; }
        [XmlElement("infDoc")] public MDFeInfDoc InfDoc { get; set; }
        [XmlElement("seg")] public List<MDFeSeg> Seg { get; set; }
        [XmlElement("prodPred")] public prodPred prodPred { get; set; }
        [XmlElement("tot")] public MDFeTot Tot { get; set; } = new MDFeTot();
        [XmlElement("infAdic")] public MDFeInfAdic InfAdic { get; set; }
        [XmlElement("infRespTec")] public infRespTec infRespTec { get; set; }
    }

    public class MDFeInfMunCarrega
    {
        [XmlElement("cMunCarrega")] public long CMunCarrega { get; set; }
        [XmlElement("xMunCarrega")] public string XMunCarrega { get; set; }
    }

    public class MDFeInfPercurso
    {
        [XmlElement("UFPer")] public Estado UFPer { get; set; }
    }

    public class MDFeEmit
    {
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
        [XmlElement("IE")] public string IE { get; set; }
        [XmlElement("xNome")] public string XNome { get; set; }
        [XmlElement("xFant")] public string XFant { get; set; }
        [XmlElement("enderEmit")] public MDFeEnderEmit EnderEmit { get; set; } = new MDFeEnderEmit();
    }

    public class MDFeEnderEmit
    {
        [XmlElement("xLgr")] public string XLgr { get; set; }
        [XmlElement("nro")] public string Nro { get; set; }
        [XmlElement("xBairro")] public string XBairro { get; set; }
        [XmlElement("cMun")] public long CMun { get; set; }
        [XmlElement("xMun")] public string XMun { get; set; }
        [XmlElement("CEP")] public string CEP { get; set; }
        [XmlElement("UF")] public Estado UF { get; set; }
        [XmlElement("fone")] public string Fone { get; set; }
        [XmlElement("email")] public string Email { get; set; }
    }

    public class MDFeInfModal
    {
        [XmlAttribute("versaoModal")] public MDFeVersaoModal VersaoModal { get; set; }
        /// <summary>The modal group; the road modal (rodo) is the one the callers build.</summary>
        [XmlElement("rodo", typeof(MDFeRodo))] public object Modal { get; set; }
    }

    public class MDFeRodo
    {
        [XmlElement("infANTT")] public MDFeInfANTT infANTT { get; set; }
        [XmlElement("veicTracao")] public MDFeVeicTracao VeicTracao { get; set; }
        [XmlElement("veicReboque")] public List<MDFeVeicReboque> VeicReboque { get; set; }
        [XmlElement("lacRodo")] public List<MDFeLacre> lacRodo { get; set; }
    }

    public class MDFeInfANTT
    {
        [XmlElement("infContratante")] public List<infContratante> infContratante { get; set; }
    }

    public class infContratante
    {
        [XmlElement("xNome")] public string xNome { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
    }

    public class MDFeVeicTracao
    {
        [XmlElement("cInt")] public string CInt { get; set; }
        [XmlElement("placa")] public string Placa { get; set; }
        [XmlElement("RENAVAM")] public string RENAVAM { get; set; }
        [XmlElement("tara")] public int Tara { get; set; }
        [XmlElement("prop")] public MDFeProp Prop { get; set; }
        [XmlElement("condutor")] public List<MDFeCondutor> Condutor { get; set; }
        [XmlIgnore] public int TpRod { get; set; }
        [XmlElement("tpRod")] public string ProxyTpRod { get => TpRod.ToString("D2"); set => TpRod = int.Parse(value); }
        [XmlIgnore] public int TpCar { get; set; }
        [XmlElement("tpCar")] public string ProxyTpCar { get => TpCar.ToString("D2"); set => TpCar = int.Parse(value); }
        [XmlElement("UF")] public Estado UF { get; set; }
    }

    public class MDFeVeicReboque
    {
        [XmlElement("cInt")] public string CInt { get; set; }
        [XmlElement("placa")] public string Placa { get; set; }
        [XmlElement("RENAVAM")] public string RENAVAM { get; set; }
        [XmlElement("tara")] public int Tara { get; set; }
        [XmlElement("prop")] public MDFeProp Prop { get; set; }
        [XmlIgnore] public int TpCar { get; set; }
        [XmlElement("tpCar")] public string ProxyTpCar { get => TpCar.ToString("D2"); set => TpCar = int.Parse(value); }
        [XmlElement("UF")] public Estado UF { get; set; }
    }

    /// <summary>prop: owner of a vehicle that is not the issuer's.</summary>
    public class MDFeProp
    {
        [XmlElement("CPF")] public string CPF { get; set; }
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("RNTRC")] public string RNTRC { get; set; }
        [XmlElement("xNome")] public string XNome { get; set; }
        [XmlElement("IE")] public string IE { get; set; }
        /// <summary>tpProp: 0 TAC agregado, 1 TAC independente, 2 outros.</summary>
        [XmlElement("tpProp")] public int MDFeTpProp { get; set; }
    }

    public class MDFeCondutor
    {
        [XmlElement("xNome")] public string XNome { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
    }

    public class MDFeLacre
    {
        [XmlElement("nLacre")] public string NLacre { get; set; }
    }

    public class MDFeInfDoc
    {
        [XmlElement("infMunDescarga")] public List<MDFeInfMunDescarga> InfMunDescarga { get; set; }
    }

    public class MDFeInfMunDescarga
    {
        [XmlElement("cMunDescarga")] public long CMunDescarga { get; set; }
        [XmlElement("xMunDescarga")] public string XMunDescarga { get; set; }
        [XmlElement("infCTe")] public List<MDFeInfCTe> InfCTe { get; set; }
        [XmlElement("infNFe")] public List<MDFeInfNFe> InfNFe { get; set; }
    }

    public class MDFeInfCTe
    {
        [XmlElement("chCTe")] public string ChCTe { get; set; }
    }

    public class MDFeInfNFe
    {
        [XmlElement("chNFe")] public string ChNFe { get; set; }
    }

    public class MDFeSeg
    {
        [XmlElement("infResp")] public MDFeInfResp InfResp { get; set; }
        [XmlElement("infSeg")] public MDFeInfSeg InfSeg { get; set; }
        [XmlElement("nApol")] public string NApol { get; set; }
        [XmlElement("nAver")] public List<string> NAver { get; set; }
    }

    public class MDFeInfResp
    {
        /// <summary>respSeg: 1 the issuer, 2 the contracting party.</summary>
        [XmlElement("respSeg")] public int RespSeg { get; set; }
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
    }

    public class MDFeInfSeg
    {
        [XmlElement("xSeg")] public string XSeg { get; set; }
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
    }

    public class prodPred
    {
        [XmlIgnore] public int tpCarga { get; set; }
        [XmlElement("tpCarga")] public string ProxyTpCarga { get => tpCarga.ToString("D2"); set => tpCarga = int.Parse(value); }
        [XmlElement("xProd")] public string xProd { get; set; }
        [XmlElement("cEAN")] public string cEAN { get; set; }
        [XmlElement("NCM")] public string NCM { get; set; }
    }

    public class MDFeTot
    {
        [XmlElement("qCTe")] public int? QCTe { get; set; }
        [XmlElement("qNFe")] public int? QNFe { get; set; }
        [XmlIgnore] public decimal vCarga { get; set; }
        [XmlElement("vCarga")] public string ProxyVCarga { get => Leiaute.Decimal(vCarga, "0.00"); set => vCarga = Leiaute.Decimal(value); }
        /// <summary>cUnid: 1 KG, 2 TON.</summary>
        [XmlIgnore] public int CUnid { get; set; }
        [XmlElement("cUnid")] public string ProxyCUnid { get => CUnid.ToString("D2"); set => CUnid = int.Parse(value); }
        [XmlIgnore] public decimal QCarga { get; set; }
        [XmlElement("qCarga")] public string ProxyQCarga { get => Leiaute.Decimal(QCarga, "0.0000"); set => QCarga = Leiaute.Decimal(value); }

        public bool ShouldSerializeQCTe() => QCTe.HasValue;
        public bool ShouldSerializeQNFe() => QNFe.HasValue;
    }

    public class MDFeInfAdic
    {
        [XmlElement("infCpl")] public string InfCpl { get; set; }
    }

    public class infRespTec
    {
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("xContato")] public string xContato { get; set; }
        [XmlElement("email")] public string email { get; set; }
        [XmlElement("fone")] public string fone { get; set; }
    }
}

namespace MDFe.Classes.Informacoes.IdentificacaoDoCte
{
    /// <summary>The 44-digit access key that identifies a transport document (CT-e and MDF-e keys
    /// share one layout): cUF, AAMM of emission, CNPJ (a CPF padded with zeros), model, series,
    /// number, emission type, numeric code and a modulo-11 check digit.</summary>
    public static class ChaveDeAcesso
    {
        public static string Gerar(int cUF, DateTime emissao, string cnpjCpf, int modelo, int serie, long numero, int tpEmis, long codigo)
        {
            string semDigito = cUF.ToString("D2") + emissao.ToString("yyMM", CultureInfo.InvariantCulture)
                + (cnpjCpf ?? "").PadLeft(14, '0') + modelo.ToString("D2") + serie.ToString("D3")
                + numero.ToString("D9") + tpEmis.ToString("D1") + codigo.ToString("D8");
            return semDigito + DigitoVerificador(semDigito);
        }

        /// <summary>Weights 2 to 9 from the right; a remainder of 0 or 1 gives 0.</summary>
        public static int DigitoVerificador(string chave)
        {
            int soma = 0, peso = 2;
            for (int i = chave.Length - 1; i >= 0; i--)
            {
                soma += (chave[i] - '0') * peso;
                peso = peso == 9 ? 2 : peso + 1;
            }
            int resto = soma % 11;
            return resto < 2 ? 0 : 11 - resto;
        }
    }
}
