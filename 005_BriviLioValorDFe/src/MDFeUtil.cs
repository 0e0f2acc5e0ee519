/*
 * Wraps the MDFe library's services for issuing and managing electronic cargo manifests. The
 * configuring constructor writes the certificate, schema and XML folders, service layout,
 * environment, issuing state and timeout into the static MDFeConfiguracao, so the settings are
 * shared across instances rather than held by this object. Each public method creates a new
 * service object per call and returns the library's response unchanged. The event methods and the
 * printing method deserialize a processed MDFe XML into MDFeProcMDFe, then take the manifest from
 * it and, for cancellation and closing, the authorization protocol number as well.
 */
using System;
using DFe.Classes.Entidades;
using DFe.Classes.Flags;
using DFe.Utils;
using MDFe.Classes.Extencoes;
using MDFe.Classes.Flags;
using MDFe.Classes.Informacoes;
using MDFe.Classes.Informacoes.Cancelamento;
using MDFe.Classes.Informacoes.Condutor;
using MDFe.Classes.Informacoes.Evento;
using MDFe.Classes.Informacoes.EventoEncerramento;
using MDFe.Classes.Informacoes.Identificacao;
using MDFe.Classes.Informacoes.IdentificacaoDoCte;
using MDFe.Classes.Informacoes.RodoviarioEvento;
using MDFe.Classes.Retorno.MDFeConsultaNaoEncerrado;
using MDFe.Classes.Retorno.MDFeEvento;
using MDFe.Classes.Retorno.MDFeRecepcao;
using MDFe.Classes.Retorno.MDFeRetRecepcao;
using MDFe.Classes.Servicos.Autorizacao;
using MDFe.Damdfe.Base;
using MDFe.Damdfe.Fast;
using MDFe.Servicos.ConsultaNaoEncerradosMDFe;
using MDFe.Servicos.EventosMDFe;
using MDFe.Servicos.RecepcaoMDFe;
using MDFe.Servicos.RetRecepcaoMDFe;
using MDFe.Utils.Configuracoes;
using System.Drawing;
using BriviLio.Valor.Comum;

namespace BriviLio.Valor.DFe
{
    /// <summary>
    /// Funcionalidades para MDFe
    /// </summary>
    public class MDFeUtil
    {
        /// <summary>
        /// Sets no configuration, so an instance made this way relies on whatever the last
        /// configuring constructor left in MDFeConfiguracao.
        /// </summary>
        public MDFeUtil()
        {

        }

        /// <summary>
        /// Contrutor que inicializa a configuração da MDFe
        /// </summary>
        public MDFeUtil(string SenhaCertificado, string PathCetificado, string SerialCertificado, TipoAmbiente ambiente, Estado UFEmitente, bool IsSalvarXml)
        {
            // These assignments go to static state, so building a second instance with other
            // arguments replaces the settings for every existing instance too.
            MDFeConfiguracao.ConfiguracaoCertificado = new ConfiguracaoCertificado
            {
                Senha = SenhaCertificado,
                Arquivo = PathCetificado,
                ManterDadosEmCache = false,
                Serial = SerialCertificado
            };
            // Both folders sit under Constante.CAMIMHO_ARQUIVOS_COMUNS and are joined with
            // backslashes, so they form Windows-style paths.
            MDFeConfiguracao.CaminhoSchemas = Constante.CAMIMHO_ARQUIVOS_COMUNS + @"\XSDMDFe\";
            MDFeConfiguracao.CaminhoSalvarXml = Constante.CAMIMHO_ARQUIVOS_COMUNS + @"\XmlMDFe\";
            MDFeConfiguracao.IsSalvarXml = IsSalvarXml;
            MDFeConfiguracao.IsAdicionaQrCode = true;
            // The layout version and the timeout are fixed here. Only the environment and the
            // issuing state come from the arguments.
            MDFeConfiguracao.VersaoWebService.VersaoLayout = MDFe.Utils.Flags.VersaoServico.Versao300;
            MDFeConfiguracao.VersaoWebService.TipoAmbiente = ambiente;
            MDFeConfiguracao.VersaoWebService.UfEmitente = UFEmitente;
            MDFeConfiguracao.VersaoWebService.TimeOut = 60000;
        }

        /// <summary>
        /// Método para emissão da MDFe para SEFAZ.
        /// </summary>
        /// <param name="mdfe">MDFe para envio.</param>
        public MDFeRetEnviMDFe Enviar(MDFe.Classes.Informacoes.MDFe mdfe)
        {
            // The manifest is signed before it is validated and sent, so validation checks the
            // signed document that is actually submitted.
            mdfe.Assina(null, null);
            mdfe.Valida();
            ServicoMDFeRecepcao servicoMDFeRecepcao = new ServicoMDFeRecepcao();
            return servicoMDFeRecepcao.MDFeRecepcao(1, mdfe);
        }

        /// <summary>
        /// Consulta do retorno da emissão da MDFe para SEFAZ.
        /// </summary>
        /// <param name="recibo">Recibo da MDFe emitida.</param>
        public MDFeRetConsReciMDFe ConsultaPorRecibo(string recibo)
        {
            ServicoMDFeRetRecepcao servicoMDFeRetRecepcao = new ServicoMDFeRetRecepcao();
            return servicoMDFeRetRecepcao.MDFeRetRecepcao(recibo);
        }

        /// <summary>
        /// Envia o evento de inclusão de condutor da MDFe.
        /// </summary>
        public MDFeRetEventoMDFe IncluirCondutor(string xml, string nomeCondutor, string cpfCondutor)
        {
            ServicoMDFeEvento servicoEvento = new ServicoMDFeEvento();
            MDFe.Classes.Informacoes.MDFe mdfe;
            // The xml must be a processed MDFe, meaning the manifest wrapped together with its
            // authorization protocol. A plain submission XML does not have this shape.
            var mdfeProc = xml.XmlStringParaClasse<MDFe.Classes.Retorno.MDFeProcMDFe>();
            mdfe = mdfeProc.MDFe;

            return servicoEvento.MDFeEventoIncluirCondutor(mdfe, 1, nomeCondutor, cpfCondutor);
        }

        public MDFeRetEventoMDFe Cancelar(string xml, string justificativa)
        {
            ServicoMDFeEvento servicoEvento = new ServicoMDFeEvento();
            MDFe.Classes.Informacoes.MDFe mdfe;
            var mdfeProc = xml.XmlStringParaClasse<MDFe.Classes.Retorno.MDFeProcMDFe>();
            mdfe = mdfeProc.MDFe;

            // The protocol number comes from the authorization embedded in the processed XML, so
            // cancelling works only on an MDFe that was already authorized.
            return servicoEvento.MDFeEventoCancelar(mdfe, 1, mdfeProc.ProtMDFe.InfProt.NProt, justificativa);
        }

        /// <summary>
        /// Envia o evento de encerramento da MDFe.
        /// </summary>
        public MDFeRetEventoMDFe Encerrar(string xmlProcMDFe)
        {
            ServicoMDFeEvento servicoEvento = new ServicoMDFeEvento();
            MDFe.Classes.Informacoes.MDFe mdfe;

            // Same input as IncluirCondutor. The protocol for closing is read from ProtMDFe in the
            // parsed document.
            var mdfeProc = xmlProcMDFe.XmlStringParaClasse<MDFe.Classes.Retorno.MDFeProcMDFe>();

            mdfe = mdfeProc.MDFe;
            return servicoEvento.MDFeEventoEncerramentoMDFeEventoEncerramento(mdfe, 1, mdfeProc.ProtMDFe.InfProt.NProt);
        }

        /// <summary>
        /// Use this overload when only the submitted MDFeEnviMDFe XML was kept. The caller supplies
        /// the protocol number that the processed XML would otherwise provide.
        /// </summary>
        public MDFeRetEventoMDFe Encerrar(string xmlMDFe, string NProt)
        {
            ServicoMDFeEvento servicoEvento = new ServicoMDFeEvento();
            MDFeEnviMDFe envio = MDFeEnviMDFe.LoadXmlString(xmlMDFe);
            MDFe.Classes.Informacoes.MDFe mdfe;

            mdfe = envio.MDFe;

            return servicoEvento.MDFeEventoEncerramentoMDFeEventoEncerramento(mdfe, 1, NProt);
        }

        /// <summary>
        /// Envia o evento de encerramento da MDFe.
        /// </summary>
        public MDFeRetEventoMDFe Encerrar(Estado UFEmitente, string ChaveAcesso, string CPFCNPJEmitente, Estado estadoEncerramento, long codigoMunicipioEncerramento, byte sequenciaEvento, string protocolo)
        {
            // Needs no XML at all, because every field the closing event needs is passed in. The
            // caller therefore chooses the event sequence number instead of the fixed 1 used by
            // the other overloads.
            ServicoMDFeEvento servicoEvento = new ServicoMDFeEvento();
            return servicoEvento.MDFeEventoEncerramentoMDFeEventoEncerramento(UFEmitente, ChaveAcesso, CPFCNPJEmitente, estadoEncerramento, codigoMunicipioEncerramento, sequenciaEvento, protocolo);
        }

        /// <summary>
        /// Consulta todos os MDFe´s que não foram encerrados.
        /// </summary>
        public MDFeRetConsMDFeNao ConsultaNaoEncerrados(string CNPJ)
        {
            ServicoMDFeConsultaNaoEncerrados servicoNaoEncerrados = new ServicoMDFeConsultaNaoEncerrados();
            return servicoNaoEncerrados.MDFeConsultaNaoEncerrados(CNPJ);
        }

        public DamdfeFrMDFe Imprimir(string Xml, bool DocumentoEncerrado, bool DocumentoCancelado, bool QuebrarLinhasObservacao, string PathRelatorio)
        {
            // Builds the DAMDFE report object without rendering it. The two status flags tell the
            // report to mark the document as closed or cancelled. The developer name is fixed and
            // the template comes from PathRelatorio.
            MDFe.Classes.Retorno.MDFeProcMDFe mdfeProc = Xml.XmlStringParaClasse<MDFe.Classes.Retorno.MDFeProcMDFe>();
            return new DamdfeFrMDFe(mdfeProc, new ConfiguracaoDamdfe { DocumentoEncerrado = DocumentoEncerrado, DocumentoCancelado = DocumentoCancelado, Desenvolvedor = "BriviLio", QuebrarLinhasObservacao = QuebrarLinhasObservacao }, PathRelatorio);
        }

        public byte[] ImageToByte(Image img)
        {
            // A null image returns null instead of throwing. Otherwise ImageConverter converts the
            // image into a byte array.
            if (img == null) return null;

            ImageConverter converter = new ImageConverter();
            return (byte[])converter.ConvertTo(img, typeof(byte[]));
        }
    }
}
