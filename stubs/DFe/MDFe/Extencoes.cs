// Stands in for the fiscal-document library: signing (Assina) and schema validation (Valida) of
// an MDF-e, as the callers use them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Xml;
using System.Xml.Schema;
using DFe.Utils;
using DFe.Utils.Assinatura;
using MDFe.Classes.Informacoes;
using MDFe.Classes.Informacoes.IdentificacaoDoCte;
using MDFe.Utils.Configuracoes;
using Manifesto = MDFe.Classes.Informacoes.MDFe;

namespace MDFe.Classes.Extencoes
{
    public static class ExtMDFe
    {
        /// <summary>Gives the manifest its access key (Id, cDV), its QR code when the settings ask
        /// for it, and signs infMDFe with the certificate given, or else the one of
        /// <paramref name="configuracaoCertificado"/>, or else the one in MDFeConfiguracao.</summary>
        public static Manifesto Assina(this Manifesto mdfe, ConfiguracaoCertificado configuracaoCertificado, X509Certificate2 certificado)
        {
            var ide = mdfe.InfMDFe.Ide;
            var emit = mdfe.InfMDFe.Emit;
            string chave = ChaveDeAcesso.Gerar((int)ide.CUF, ide.DhEmi, emit.CNPJ ?? emit.CPF, (int)ide.Mod, ide.Serie, ide.NMDF, ide.TpEmis, ide.CMDF);
            ide.CDV = chave[chave.Length - 1] - '0';
            mdfe.InfMDFe.Id = "MDFe" + chave;

            if (MDFeConfiguracao.IsAdicionaQrCode)
            {
                mdfe.InfMDFeSupl = new MDFeInfMDFeSupl
                {
                    QrCodMDFe = MDFeConfiguracao.UrlQrCode + "?chMDFe=" + chave + "&tpAmb=" + (int)ide.TpAmb
                };
            }

            if (certificado == null)
            {
                certificado = CertificadoDigital.ObterCertificado(configuracaoCertificado ?? MDFeConfiguracao.ConfiguracaoCertificado);
            }
            mdfe.Signature = null;
            var documento = new XmlDocument { PreserveWhitespace = true };
            documento.LoadXml(FuncoesXml.ClasseParaXmlString(mdfe));
            mdfe.Signature = AssinaturaDigital.Assinar(documento, mdfe.InfMDFe.Id, certificado);
            return mdfe;
        }

        /// <summary>Checks the manifest against the layout's XSD (mdfe_v3.00.xsd and the files it
        /// includes) in MDFeConfiguracao.CaminhoSchemas; without that file the validation fails.</summary>
        public static void Valida(this Manifesto mdfe)
        {
            string arquivo = Path.Combine(Caminho.Local(MDFeConfiguracao.CaminhoSchemas ?? ""), "mdfe_v" + MDFeConfiguracao.VersaoTexto + ".xsd");
            if (!File.Exists(arquivo))
            {
                throw new InvalidOperationException("Schema não encontrado: " + arquivo);
            }

            var documento = new XmlDocument();
            documento.LoadXml(FuncoesXml.ClasseParaXmlString(mdfe));
            documento.Schemas.Add(null, arquivo);
            var erros = new List<string>();
            documento.Validate((origem, evento) => erros.Add(evento.Message));
            if (erros.Count > 0)
            {
                throw new XmlSchemaValidationException("Erro na validação do MDF-e: " + string.Join(Environment.NewLine, erros));
            }
        }
    }
}
