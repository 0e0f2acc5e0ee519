// Stands in for the fiscal-document library: the process-wide MDF-e settings the callers fill
// (certificate, folders, layout version, environment, issuing state, timeout) and the address of
// the MDF-e web services, which comes from a setting.
using System.Configuration;
using DFe.Classes.Entidades;
using DFe.Classes.Flags;
using DFe.Utils;
using MDFe.Utils.Flags;

namespace MDFe.Utils.Flags
{
    public enum VersaoServico
    {
        Versao300
    }
}

namespace MDFe.Utils.Configuracoes
{
    public class MDFeVersaoWebService
    {
        public VersaoServico VersaoLayout { get; set; } = VersaoServico.Versao300;
        public TipoAmbiente TipoAmbiente { get; set; } = TipoAmbiente.Homologacao;
        public Estado UfEmitente { get; set; }
        /// <summary>Milliseconds per web service call.</summary>
        public int TimeOut { get; set; } = 100000;
    }

    public static class MDFeConfiguracao
    {
        public static ConfiguracaoCertificado ConfiguracaoCertificado { get; set; }
        public static string CaminhoSchemas { get; set; }
        public static string CaminhoSalvarXml { get; set; }
        public static bool IsSalvarXml { get; set; }
        public static bool IsAdicionaQrCode { get; set; }
        public static MDFeVersaoWebService VersaoWebService { get; set; } = new MDFeVersaoWebService();

        /// <summary>Base address of the MDF-e web services (each service name is appended):
        /// appSettings MDFE_URL_SEFAZ, by default a service on this machine.</summary>
        public static string UrlWebService { get; set; } =
            ConfigurationManager.AppSettings["MDFE_URL_SEFAZ"] ?? "http://127.0.0.1:8085/mdfe/";

        /// <summary>Address printed in the QR code of the manifest (appSettings MDFE_URL_QRCODE).</summary>
        public static string UrlQrCode { get; set; } =
            ConfigurationManager.AppSettings["MDFE_URL_QRCODE"] ?? "https://dfe-portal.svrs.rs.gov.br/mdfe/qrCode";

        internal static string VersaoTexto => "3.00";
    }
}
