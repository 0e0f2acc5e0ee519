// Stands in for the fiscal-document library: the MDF-e event classes of layout 3.00 (eventoMDFe
// with the cancel, close and driver-inclusion details) that the callers send and read back.
using System.Xml;
using System.Xml.Serialization;
using DFe.Classes.Entidades;
using DFe.Classes.Flags;
using MDFe.Classes.Flags;
using MDFe.Classes.Informacoes.Cancelamento;
using MDFe.Classes.Informacoes.Condutor;
using MDFe.Classes.Informacoes.EventoEncerramento;
using MDFe.Classes.Informacoes.RodoviarioEvento;

namespace MDFe.Classes.Informacoes.Evento
{
    /// <summary>
    /// Maps the MDF-e event document for XmlSerializer. eventoMDFe wraps infEvento, and its
    /// detEvento carries one cancel, close or driver-inclusion detail, whose element name is chosen
    /// by the runtime type of EventoContainer. Like the state fields of the manifest, cOrgao and
    /// cUF go through Proxy properties, so they are written as numeric IBGE codes and not as state
    /// abbreviations.
    /// </summary>
    [XmlRoot("eventoMDFe", Namespace = Leiaute.Ns)]
    public class MDFeEventoMDFe
    {
        [XmlAttribute("versao")] public string Versao { get; set; } = Leiaute.Versao;
        [XmlElement("infEvento")] public MDFeInfEvento InfEvento { get; set; }
        [XmlAnyElement("Signature", Namespace = Leiaute.NsAssinatura)] public XmlElement Signature { get; set; }
    }

    public class MDFeInfEvento
    {
        /// <summary>"ID" + tpEvento + chMDFe + nSeqEvento in two digits.</summary>
        [XmlAttribute("Id")] public string Id { get; set; }
        [XmlIgnore] public Estado COrgao { get; set; }
        [XmlElement("cOrgao")] public int ProxyCOrgao { get => (int)COrgao; set => COrgao = (Estado)value; }
        [XmlElement("tpAmb")] public TipoAmbiente TpAmb { get; set; }
        [XmlElement("CNPJ")] public string CNPJ { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
        [XmlElement("chMDFe")] public string ChMDFe { get; set; }
        [XmlElement("dhEvento")] public string DhEvento { get; set; }
        [XmlElement("tpEvento")] public MDFeTipoEvento TpEvento { get; set; }
        [XmlElement("nSeqEvento")] public byte NSeqEvento { get; set; }
        [XmlElement("detEvento")] public MDFeDetEvento DetEvento { get; set; }
    }

    public class MDFeDetEvento
    {
        [XmlAttribute("versaoEvento")] public string VersaoEvento { get; set; } = Leiaute.Versao;
        [XmlElement("evCancMDFe", typeof(MDFeEvCancMDFe))]
        [XmlElement("evEncMDFe", typeof(MDFeEvEncMDFe))]
        [XmlElement("evIncCondutorMDFe", typeof(MDFeEvIncCondutorMDFe))]
        public object EventoContainer { get; set; }
    }
}

namespace MDFe.Classes.Informacoes.Cancelamento
{
    public class MDFeEvCancMDFe
    {
        [XmlElement("descEvento")] public string DescEvento { get; set; } = "Cancelamento";
        [XmlElement("nProt")] public string NProt { get; set; }
        [XmlElement("xJust")] public string XJust { get; set; }
    }
}

namespace MDFe.Classes.Informacoes.EventoEncerramento
{
    public class MDFeEvEncMDFe
    {
        [XmlElement("descEvento")] public string DescEvento { get; set; } = "Encerramento";
        [XmlElement("nProt")] public string NProt { get; set; }
        /// <summary>dtEnc: closing date, yyyy-MM-dd.</summary>
        [XmlElement("dtEnc")] public string DtEnc { get; set; }
        [XmlIgnore] public Estado CUF { get; set; }
        [XmlElement("cUF")] public int ProxyCUF { get => (int)CUF; set => CUF = (Estado)value; }
        [XmlElement("cMun")] public long CMun { get; set; }
    }
}

namespace MDFe.Classes.Informacoes.Condutor
{
    public class MDFeEvIncCondutorMDFe
    {
        [XmlElement("descEvento")] public string DescEvento { get; set; } = "Inclusao Condutor";
        [XmlElement("condutor")] public MDFeCondutorIncluir Condutor { get; set; }
    }
}

namespace MDFe.Classes.Informacoes.RodoviarioEvento
{
    /// <summary>The driver added to the road modal by the driver-inclusion event.</summary>
    public class MDFeCondutorIncluir
    {
        [XmlElement("xNome")] public string XNome { get; set; }
        [XmlElement("CPF")] public string CPF { get; set; }
    }
}
