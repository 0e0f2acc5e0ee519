// Stands in for the fiscal-document library: XML (de)serialization, certificate loading and
// XML signature helpers that the callers use. Only the members they use are here.
using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using System.Xml.Serialization;

namespace DFe.Utils
{
    /// <summary>Where the signing certificate comes from: a PFX file (Arquivo/Senha) or, without a
    /// file, the certificate store entry with the serial number Serial.</summary>
    public class ConfiguracaoCertificado
    {
        public string Arquivo { get; set; }
        public string Senha { get; set; }
        public string Serial { get; set; }
        /// <summary>True keeps the loaded certificate for later calls with the same file/serial.</summary>
        public bool ManterDadosEmCache { get; set; }
    }

    public static class FuncoesXml
    {
        /// <summary>Reads an XML string into the class that maps its root element.</summary>
        public static T XmlStringParaClasse<T>(this string input) where T : class
        {
            var serializador = new XmlSerializer(typeof(T));
            using (var leitor = new StringReader(input.TrimStart('\uFEFF')))
            {
                return (T)serializador.Deserialize(leitor);
            }
        }

        /// <summary>Writes the object as XML, without declaration or extra namespace prefixes, so
        /// that the text signed is the text sent.</summary>
        public static string ClasseParaXmlString<T>(T objeto)
        {
            var serializador = new XmlSerializer(typeof(T));
            var raiz = (XmlRootAttribute)Attribute.GetCustomAttribute(typeof(T), typeof(XmlRootAttribute));
            var namespaces = new XmlSerializerNamespaces();
            namespaces.Add("", raiz != null && raiz.Namespace != null ? raiz.Namespace : "");
            var texto = new StringWriter();
            using (var escritor = XmlWriter.Create(texto, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                serializador.Serialize(escritor, objeto, namespaces);
            }
            return texto.ToString();
        }
    }

    public static class CertificadoDigital
    {
        private static X509Certificate2 _emCache;
        private static string _origemEmCache;

        public static X509Certificate2 ObterCertificado(ConfiguracaoCertificado configuracao)
        {
            if (configuracao == null) throw new InvalidOperationException("Certificado digital não configurado.");
            string origem = configuracao.Arquivo + "|" + configuracao.Serial;
            if (configuracao.ManterDadosEmCache && _emCache != null && _origemEmCache == origem) return _emCache;

            X509Certificate2 certificado = !string.IsNullOrEmpty(configuracao.Arquivo)
                ? new X509Certificate2(Caminho.Local(configuracao.Arquivo), configuracao.Senha, X509KeyStorageFlags.Exportable)
                : BuscarPorSerial(configuracao.Serial);

            if (configuracao.ManterDadosEmCache)
            {
                _emCache = certificado;
                _origemEmCache = origem;
            }
            return certificado;
        }

        private static X509Certificate2 BuscarPorSerial(string serial)
        {
            foreach (var local in new[] { StoreLocation.CurrentUser, StoreLocation.LocalMachine })
            {
                var repositorio = new X509Store(StoreName.My, local);
                repositorio.Open(OpenFlags.ReadOnly);
                try
                {
                    var achados = repositorio.Certificates.Find(X509FindType.FindBySerialNumber, serial ?? "", false);
                    if (achados.Count > 0) return achados[0];
                }
                finally
                {
                    repositorio.Close();
                }
            }
            throw new InvalidOperationException("Certificado digital de série " + serial + " não encontrado.");
        }
    }

    /// <summary>Paths come from Windows-style settings (backslashes); on other systems they are
    /// turned into local paths.</summary>
    internal static class Caminho
    {
        public static string Local(string caminho)
        {
            if (caminho == null || Path.DirectorySeparatorChar == '\\') return caminho;
            return caminho.Replace('\\', Path.DirectorySeparatorChar);
        }
    }
}

namespace DFe.Utils.Assinatura
{
    public static class AssinaturaDigital
    {
        /// <summary>Signs the element whose Id attribute is <paramref name="id"/> (enveloped,
        /// C14N, RSA-SHA1 as the fiscal layouts ask) and returns the Signature element, to be
        /// placed as the last child of the signed element's parent.</summary>
        public static XmlElement Assinar(XmlDocument documento, string id, X509Certificate2 certificado)
        {
            var assinatura = new SignedXml(documento) { SigningKey = certificado.GetRSAPrivateKey() };
            assinatura.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigC14NTransformUrl;
            assinatura.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url;

            var referencia = new Reference("#" + id) { DigestMethod = SignedXml.XmlDsigSHA1Url };
            referencia.AddTransform(new XmlDsigEnvelopedSignatureTransform());
            referencia.AddTransform(new XmlDsigC14NTransform());
            assinatura.AddReference(referencia);

            var chave = new KeyInfo();
            chave.AddClause(new KeyInfoX509Data(certificado));
            assinatura.KeyInfo = chave;

            assinatura.ComputeSignature();
            return assinatura.GetXml();
        }
    }
}
