// Stands in for the fiscal-document library: the MDF-e requests and answers of layout 3.00
// (enviMDFe/retEnviMDFe, consReciMDFe/retConsReciMDFe with protMDFe, retEventoMDFe,
// consMDFeNaoEnc/retConsMDFeNaoEnc) and the process documents mdfeProc and procEventoMDFe.
using System.Collections.Generic;
using System.Xml.Serialization;
using DFe.Classes.Flags;
using DFe.Utils;
using MDFe.Classes.Informacoes.Evento;
using MDFe.Classes.Retorno.MDFeEvento;
using MDFe.Classes.Retorno.MDFeRetRecepcao;
using Manifesto = MDFe.Classes.Informacoes.MDFe;

namespace MDFe.Classes.Servicos.Autorizacao
{
    [XmlRoot("enviMDFe", Namespace = Leiaute.Ns)]
    public class MDFeEnviMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("idLote")] public string IdLote { get; set; }
        [XmlElement("MDFe")] public Manifesto MDFe { get; set; }

        public static MDFeEnviMDFe LoadXmlString(string xml) => xml.XmlStringParaClasse<MDFeEnviMDFe>();
    }

    [XmlRoot("consReciMDFe", Namespace = Leiaute.Ns)]
    public class MDFeConsReciMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("nRec")] public string NRec { get; set; }
    }

    [XmlRoot("consMDFeNaoEnc", Namespace = Leiaute.Ns)]
    public class MDFeConsMDFeNaoEnc
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("xServ")] public string XServ { get; set; } = "CONSULTAR NÃO ENCERRADOS";
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
    }
}

namespace MDFe.Classes.Retorno.MDFeRecepcao
{
    [XmlRoot("retEnviMDFe", Namespace = Leiaute.Ns)]
    public class MDFeRetEnviMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("cUF")] public int CUF { get; set; }
        [XmlElement("verAplic")] public string VerAplic { get; set; }
        [XmlElement("cStat")] public int CStat { get; set; }
        [XmlElement("xMotivo")] public string XMotivo { get; set; }
        [XmlElement("infRec")] public MDFeInfRec InfRec { get; set; }

        [XmlIgnore] public string EnvioXmlString { get; set; }
        [XmlIgnore] public string RetornoXmlString { get; set; }
        /// <summary>The whole exchange: the batch sent (enviMDFe, with the manifest's Id) followed
        /// by the answer.</summary>
        [XmlIgnore] public string RetornoCompleto { get; set; }
    }

    public class MDFeInfRec
    {
        [XmlElement("nRec")] public string NRec { get; set; }
        [XmlElement("dhRecbto")] public string DhRecbto { get; set; }
        [XmlElement("tMed")] public int TMed { get; set; }
    }
}

namespace MDFe.Classes.Retorno.MDFeRetRecepcao
{
    [XmlRoot("retConsReciMDFe", Namespace = Leiaute.Ns)]
    public class MDFeRetConsReciMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("verAplic")] public string VerAplic { get; set; }
        [XmlElement("nRec")] public string NRec { get; set; }
        [XmlElement("cStat")] public int CStat { get; set; }
        [XmlElement("xMotivo")] public string XMotivo { get; set; }
        [XmlElement("cUF")] public int CUF { get; set; }
        [XmlElement("protMDFe")] public MDFeProtMDFe ProtMDFe { get; set; }

        [XmlIgnore] public string EnvioXmlString { get; set; }
        [XmlIgnore] public string RetornoXmlString { get; set; }
    }

    [XmlRoot("protMDFe", Namespace = Leiaute.Ns)]
    public class MDFeProtMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("infProt")] public MDFeInfProt InfProt { get; set; }
    }

    public class MDFeInfProt
    {
        [XmlAttribute("Id")] public string Id { get; set; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("verAplic")] public string VerAplic { get; set; }
        [XmlElement("chMDFe")] public string ChMDFe { get; set; }
        [XmlElement("dhRecbto")] public string DhRecbto { get; set; }
        [XmlElement("nProt")] public string NProt { get; set; }
        [XmlElement("digVal")] public string DigVal { get; set; }
        [XmlElement("cStat")] public int CStat { get; set; }
        [XmlElement("xMotivo")] public string XMotivo { get; set; }
    }
}

namespace MDFe.Classes.Retorno.MDFeEvento
{
    [XmlRoot("retEventoMDFe", Namespace = Leiaute.Ns)]
    public class MDFeRetEventoMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; }
        [XmlElement("infEvento")] public MDFeRetInfEvento InfEvento { get; set; }

        /// <summary>The signed eventoMDFe sent.</summary>
        [XmlIgnore] public string EnvioXmlString { get; set; }
        /// <summary>The retEventoMDFe received.</summary>
        [XmlIgnore] public string RetornoXmlString { get; set; }
    }

    public class MDFeRetInfEvento
    {
        [XmlAttribute("Id")] public string Id { get; set; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("verAplic")] public string VerAplic { get; set; }
        [XmlElement("cOrgao")] public int COrgao { get; set; }
        [XmlElement("cStat")] public int CStat { get; set; }
        [XmlElement("xMotivo")] public string XMotivo { get; set; }
        [XmlElement("chMDFe")] public string ChMDFe { get; set; }
        [XmlElement("tpEvento")] public string TpEvento { get; set; }
        [XmlElement("xEvento")] public string XEvento { get; set; }
        [XmlElement("nSeqEvento")] public int NSeqEvento { get; set; }
        [XmlElement("dhRegEvento")] public string DhRegEvento { get; set; }
        [XmlElement("nProt")] public string NProt { get; set; }
    }
}

namespace MDFe.Classes.Retorno.MDFeConsultaNaoEncerrado
{
    [XmlRoot("retConsMDFeNaoEnc", Namespace = Leiaute.Ns)]
    public class MDFeRetConsMDFeNao
    {
        [XmlAttribute("versao")] public string Versao { get; set; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("verAplic")] public string VerAplic { get; set; }
        [XmlElement("cStat")] public int CStat { get; set; }
        [XmlElement("xMotivo")] public string XMotivo { get; set; }
        [XmlElement("cUF")] public int CUF { get; set; }
        [XmlElement("infMDFe")] public List<MDFeInfMDFeNao> InfMDFe { get; set; }

        [XmlIgnore] public string EnvioXmlString { get; set; }
        [XmlIgnore] public string RetornoXmlString { get; set; }
    }

    public class MDFeInfMDFeNao
    {
        [XmlElement("chMDFe")] public string ChMDFe { get; set; }
        [XmlElement("nProt")] public string NProt { get; set; }
    }
}

namespace MDFe.Classes.Retorno
{
    /// <summary>mdfeProc: the authorized manifest with its protocol.</summary>
    [XmlRoot("mdfeProc", Namespace = Leiaute.Ns)]
    public class MDFeProcMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("MDFe")] public Manifesto MDFe { get; set; }
        [XmlElement("protMDFe")] public MDFeProtMDFe ProtMDFe { get; set; }
    }

    /// <summary>procEventoMDFe: an event with its answer.</summary>
    [XmlRoot("procEventoMDFe", Namespace = Leiaute.Ns)]
    public class MDFeProcEventoMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("eventoMDFe")] public MDFeEventoMDFe EventoMDFe { get; set; }
        [XmlElement("retEventoMDFe")] public MDFeRetEventoMDFe RetEventoMDFe { get; set; }
    }
}
