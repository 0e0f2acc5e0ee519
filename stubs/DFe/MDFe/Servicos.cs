// Stands in for the fiscal-document library: the MDF-e web service clients (reception, return
// of a receipt, events, consult of manifests not closed). Each one sends its layout 3.00 message
// in a SOAP 1.2 envelope to MDFeConfiguracao.UrlWebService + the service name and reads the
// answer into the return classes.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using DFe.Classes.Entidades;
using DFe.Classes.Flags;
using DFe.Utils;
using DFe.Utils.Assinatura;
using MDFe.Classes;
using MDFe.Classes.Flags;
using MDFe.Classes.Informacoes.Cancelamento;
using MDFe.Classes.Informacoes.Condutor;
using MDFe.Classes.Informacoes.Evento;
using MDFe.Classes.Informacoes.EventoEncerramento;
using MDFe.Classes.Informacoes.RodoviarioEvento;
using MDFe.Classes.Retorno.MDFeConsultaNaoEncerrado;
using MDFe.Classes.Retorno.MDFeEvento;
using MDFe.Classes.Retorno.MDFeRecepcao;
using MDFe.Classes.Retorno.MDFeRetRecepcao;
using MDFe.Classes.Servicos.Autorizacao;
using MDFe.Utils.Configuracoes;
using Manifesto = MDFe.Classes.Informacoes.MDFe;

namespace MDFe.Servicos
{
    internal static class ServicoSoap
    {
        private const string Soap12 = "http://www.w3.org/2003/05/soap-envelope";

        /// <summary>Posts <paramref name="xmlDados"/> to the service and returns the element
        /// <paramref name="retorno"/> of the answer.</summary>
        public static string Executar(string servico, string operacao, string xmlDados, string retorno)
        {
            string wsdl = "http://www.portalfiscal.inf.br/mdfe/wsdl/" + servico;
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?>"
                + "<soap12:Envelope xmlns:soap12=\"" + Soap12 + "\">"
                + "<soap12:Header><mdfeCabecMsg xmlns=\"" + wsdl + "\"><cUF>" + (int)MDFeConfiguracao.VersaoWebService.UfEmitente
                + "</cUF><versaoDados>" + MDFeConfiguracao.VersaoTexto + "</versaoDados></mdfeCabecMsg></soap12:Header>"
                + "<soap12:Body><mdfeDadosMsg xmlns=\"" + wsdl + "\">" + xmlDados + "</mdfeDadosMsg></soap12:Body>"
                + "</soap12:Envelope>";

            var pedido = (HttpWebRequest)WebRequest.Create(MDFeConfiguracao.UrlWebService.TrimEnd('/') + "/" + servico);
            pedido.Method = "POST";
            pedido.ContentType = "application/soap+xml; charset=utf-8; action=\"" + wsdl + "/" + operacao + "\"";
            pedido.Timeout = MDFeConfiguracao.VersaoWebService.TimeOut;
            if (pedido.RequestUri.Scheme == Uri.UriSchemeHttps)
            {
                pedido.ClientCertificates.Add(CertificadoDigital.ObterCertificado(MDFeConfiguracao.ConfiguracaoCertificado));
            }
            byte[] corpo = Encoding.UTF8.GetBytes(envelope);
            using (var fluxo = pedido.GetRequestStream())
            {
                fluxo.Write(corpo, 0, corpo.Length);
            }

            string resposta;
            try
            {
                using (var r = pedido.GetResponse()) resposta = Ler(r);
            }
            catch (WebException ex) when (ex.Response != null)
            {
                throw new WebException(servico + ": " + ex.Message + Environment.NewLine + Ler(ex.Response), ex);
            }

            var documento = new XmlDocument();
            documento.LoadXml(resposta);
            var achados = documento.GetElementsByTagName(retorno, Leiaute.Ns);
            if (achados.Count == 0)
            {
                throw new InvalidOperationException(servico + ": resposta sem " + retorno + ": " + resposta);
            }
            return achados[0].OuterXml;
        }

        private static string Ler(WebResponse resposta)
        {
            using (var leitor = new StreamReader(resposta.GetResponseStream(), Encoding.UTF8)) return leitor.ReadToEnd();
        }

        /// <summary>Keeps a copy of a message in MDFeConfiguracao.CaminhoSalvarXml when IsSalvarXml.</summary>
        public static void Salvar(string nome, string xml)
        {
            if (!MDFeConfiguracao.IsSalvarXml || string.IsNullOrEmpty(MDFeConfiguracao.CaminhoSalvarXml)) return;
            string pasta = Caminho.Local(MDFeConfiguracao.CaminhoSalvarXml);
            Directory.CreateDirectory(pasta);
            File.WriteAllText(Path.Combine(pasta, nome), xml);
        }
    }
}

namespace MDFe.Servicos.RecepcaoMDFe
{
    public class ServicoMDFeRecepcao
    {
        /// <summary>Sends the signed manifest in batch <paramref name="lote"/>; the answer carries
        /// the receipt (infRec.nRec).</summary>
        public MDFeRetEnviMDFe MDFeRecepcao(long lote, Manifesto mdfe)
        {
            string envio = FuncoesXml.ClasseParaXmlString(new MDFeEnviMDFe { IdLote = lote.ToString(), MDFe = mdfe });
            string chave = (mdfe.InfMDFe.Id ?? "").Replace("MDFe", "");
            ServicoSoap.Salvar(chave + "_enviMDFe.xml", envio);

            string xmlRetorno = ServicoSoap.Executar("MDFeRecepcao", "mdfeRecepcaoLote", envio, "retEnviMDFe");
            ServicoSoap.Salvar(chave + "_retEnviMDFe.xml", xmlRetorno);

            var retorno = xmlRetorno.XmlStringParaClasse<MDFeRetEnviMDFe>();
            retorno.EnvioXmlString = envio;
            retorno.RetornoXmlString = xmlRetorno;
            retorno.RetornoCompleto = envio + xmlRetorno;
            return retorno;
        }
    }
}

namespace MDFe.Servicos.RetRecepcaoMDFe
{
    public class ServicoMDFeRetRecepcao
    {
        public MDFeRetConsReciMDFe MDFeRetRecepcao(string recibo)
        {
            string envio = FuncoesXml.ClasseParaXmlString(new MDFeConsReciMDFe
            {
                TpAmb = MDFeConfiguracao.VersaoWebService.TipoAmbiente,
                NRec = recibo
            });
            string xmlRetorno = ServicoSoap.Executar("MDFeRetRecepcao", "mdfeRetRecepcao", envio, "retConsReciMDFe");
            ServicoSoap.Salvar(recibo + "_retConsReciMDFe.xml", xmlRetorno);

            var retorno = xmlRetorno.XmlStringParaClasse<MDFeRetConsReciMDFe>();
            retorno.EnvioXmlString = envio;
            retorno.RetornoXmlString = xmlRetorno;
            return retorno;
        }
    }
}

namespace MDFe.Servicos.ConsultaNaoEncerradosMDFe
{
    public class ServicoMDFeConsultaNaoEncerrados
    {
        /// <summary>Asks for the manifests of the issuer (CNPJ, or CPF when 11 digits) not closed yet.</summary>
        public MDFeRetConsMDFeNao MDFeConsultaNaoEncerrados(string cpfCnpj)
        {
            var consulta = new MDFeConsMDFeNaoEnc { TpAmb = MDFeConfiguracao.VersaoWebService.TipoAmbiente };
            if (cpfCnpj != null && cpfCnpj.Length == 11) consulta.CPF = cpfCnpj; else consulta.CNPJ = cpfCnpj;
            string envio = FuncoesXml.ClasseParaXmlString(consulta);
            string xmlRetorno = ServicoSoap.Executar("MDFeConsNaoEnc", "mdfeConsNaoEnc", envio, "retConsMDFeNaoEnc");

            var retorno = xmlRetorno.XmlStringParaClasse<MDFeRetConsMDFeNao>();
            retorno.EnvioXmlString = envio;
            retorno.RetornoXmlString = xmlRetorno;
            return retorno;
        }
    }
}

namespace MDFe.Servicos.EventosMDFe
{
    public class ServicoMDFeEvento
    {
        public MDFeRetEventoMDFe MDFeEventoIncluirCondutor(Manifesto mdfe, byte sequenciaEvento, string nome, string cpf)
        {
            var detalhe = new MDFeEvIncCondutorMDFe { Condutor = new MDFeCondutorIncluir { XNome = nome, CPF = cpf } };
            return Enviar(mdfe, MDFeTipoEvento.InclusaoDeCondutor, sequenciaEvento, detalhe);
        }

        public MDFeRetEventoMDFe MDFeEventoCancelar(Manifesto mdfe, byte sequenciaEvento, string protocolo, string justificativa)
        {
            var detalhe = new MDFeEvCancMDFe { NProt = protocolo, XJust = justificativa };
            return Enviar(mdfe, MDFeTipoEvento.Cancelamento, sequenciaEvento, detalhe);
        }

        /// <summary>Closes the manifest today in the state where the trip ends (UFFim) and the
        /// last unloading municipality.</summary>
        public MDFeRetEventoMDFe MDFeEventoEncerramentoMDFeEventoEncerramento(Manifesto mdfe, byte sequenciaEvento, string protocolo)
        {
            var detalhe = new MDFeEvEncMDFe
            {
                NProt = protocolo,
                DtEnc = DateTime.Now.ToString("yyyy-MM-dd"),
                CUF = mdfe.InfMDFe.Ide.UFFim,
                CMun = mdfe.InfMDFe.InfDoc.InfMunDescarga.Last().CMunDescarga
            };
            return Enviar(mdfe, MDFeTipoEvento.Encerramento, sequenciaEvento, detalhe);
        }

        /// <summary>Closes by access key, without the manifest's XML.</summary>
        public MDFeRetEventoMDFe MDFeEventoEncerramentoMDFeEventoEncerramento(Estado ufEmitente, string chave, string cpfCnpjEmitente,
            Estado ufEncerramento, long codigoMunicipioEncerramento, byte sequenciaEvento, string protocolo)
        {
            var detalhe = new MDFeEvEncMDFe
            {
                NProt = protocolo,
                DtEnc = DateTime.Now.ToString("yyyy-MM-dd"),
                CUF = ufEncerramento,
                CMun = codigoMunicipioEncerramento
            };
            string cnpj = cpfCnpjEmitente != null && cpfCnpjEmitente.Length == 11 ? null : cpfCnpjEmitente;
            string cpf = cnpj == null ? cpfCnpjEmitente : null;
            return Enviar(ufEmitente, MDFeConfiguracao.VersaoWebService.TipoAmbiente, cnpj, cpf, chave,
                MDFeTipoEvento.Encerramento, sequenciaEvento, detalhe);
        }

        private static MDFeRetEventoMDFe Enviar(Manifesto mdfe, MDFeTipoEvento tipo, byte sequencia, object detalhe)
        {
            string chave = mdfe.InfMDFe.Id.Replace("MDFe", "");
            // cOrgao is the issuing state, the first two digits of the key.
            return Enviar((Estado)int.Parse(chave.Substring(0, 2)), mdfe.InfMDFe.Ide.TpAmb, mdfe.InfMDFe.Emit.CNPJ,
                mdfe.InfMDFe.Emit.CPF, chave, tipo, sequencia, detalhe);
        }

        private static MDFeRetEventoMDFe Enviar(Estado orgao, TipoAmbiente ambiente, string cnpj, string cpf, string chave,
            MDFeTipoEvento tipo, byte sequencia, object detalhe)
        {
            var evento = new MDFeEventoMDFe
            {
                InfEvento = new MDFeInfEvento
                {
                    Id = "ID" + (int)tipo + chave + sequencia.ToString("D2"),
                    COrgao = orgao,
                    TpAmb = ambiente,
                    CNPJ = cnpj,
                    CPF = cpf,
                    ChMDFe = chave,
                    DhEvento = Leiaute.DataHora(DateTime.Now),
                    TpEvento = tipo,
                    NSeqEvento = sequencia,
                    DetEvento = new MDFeDetEvento { EventoContainer = detalhe }
                }
            };
            var documento = new XmlDocument { PreserveWhitespace = true };
            documento.LoadXml(FuncoesXml.ClasseParaXmlString(evento));
            evento.Signature = AssinaturaDigital.Assinar(documento, evento.InfEvento.Id,
                CertificadoDigital.ObterCertificado(MDFeConfiguracao.ConfiguracaoCertificado));

            string envio = FuncoesXml.ClasseParaXmlString(evento);
            ServicoSoap.Salvar(chave + "_" + (int)tipo + "_" + sequencia + "_eventoMDFe.xml", envio);
            string xmlRetorno = ServicoSoap.Executar("MDFeRecepcaoEvento", "mdfeRecepcaoEvento", envio, "retEventoMDFe");
            ServicoSoap.Salvar(chave + "_" + (int)tipo + "_" + sequencia + "_retEventoMDFe.xml", xmlRetorno);

            var retorno = xmlRetorno.XmlStringParaClasse<MDFeRetEventoMDFe>();
            retorno.EnvioXmlString = envio;
            retorno.RetornoXmlString = xmlRetorno;
            return retorno;
        }
    }
}
