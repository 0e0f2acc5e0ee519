// Stands in for the fiscal-document library: DAMDFE printing. A plain renderer: it writes a
// one-page PDF listing the manifest's key fields; the report template the callers name is not
// read.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using DFe.Utils;
using MDFe.Classes.Informacoes;
using MDFe.Classes.Retorno;
using MDFe.Damdfe.Base;

namespace MDFe.Damdfe.Base
{
    /// <summary>
    /// Builds the DAMDFE as a plain PDF. DamdfeFrMDFe turns the authorized manifest and its
    /// protocol into text lines: key, protocol, identification, issuer, road vehicle and drivers,
    /// totals, CT-e and NF-e keys per unloading town, and observations. The ConfiguracaoDamdfe
    /// flags add the closing, cancellation and developer lines. Pdf then writes these lines, one
    /// after another, onto a single A4 page.
    /// </summary>
    public class ConfiguracaoDamdfe
    {
        /// <summary>Prints the "encerrado" mark.</summary>
        public bool DocumentoEncerrado { get; set; }
        /// <summary>Prints the "cancelado" mark.</summary>
        public bool DocumentoCancelado { get; set; }
        /// <summary>Name printed at the foot as the system's developer.</summary>
        public string Desenvolvedor { get; set; }
        /// <summary>Breaks the observations into lines of the page's width instead of one line.</summary>
        public bool QuebrarLinhasObservacao { get; set; }
    }
}

namespace MDFe.Damdfe.Fast
{
    public class DamdfeFrMDFe
    {
        private const int LarguraLinha = 95;
        private readonly MDFeProcMDFe _proc;
        private readonly ConfiguracaoDamdfe _configuracao;

        public DamdfeFrMDFe(MDFeProcMDFe proc, ConfiguracaoDamdfe configuracao, string arquivoRelatorio)
        {
            _proc = proc;
            _configuracao = configuracao ?? new ConfiguracaoDamdfe();
        }

        public void ExportarPdf(string arquivo)
        {
            File.WriteAllBytes(Caminho.Local(arquivo), Pdf(Linhas()));
        }

        private List<string> Linhas()
        {
            var inf = _proc.MDFe.InfMDFe;
            var ide = inf.Ide;
            var linhas = new List<string>
            {
                "DAMDFE - Documento Auxiliar do Manifesto Eletronico de Documentos Fiscais",
                "",
                "Chave de acesso: " + (inf.Id ?? "").Replace("MDFe", ""),
                "Protocolo de autorizacao: " + (_proc.ProtMDFe?.InfProt == null ? "" : _proc.ProtMDFe.InfProt.NProt + " " + _proc.ProtMDFe.InfProt.DhRecbto),
                "Modelo 58  Serie " + ide.Serie + "  Numero " + ide.NMDF + "  Emissao " + ide.DhEmi.ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture),
                "UF carregamento " + ide.UFIni + "  UF descarregamento " + ide.UFFim,
                "Emitente: " + inf.Emit.XNome + "  CNPJ/CPF " + (inf.Emit.CNPJ ?? inf.Emit.CPF) + "  IE " + inf.Emit.IE,
            };
            if (inf.InfModal?.Modal is MDFeRodo rodo && rodo.VeicTracao != null)
            {
                linhas.Add("Veiculo: " + rodo.VeicTracao.Placa + (rodo.VeicReboque == null ? "" : " " + string.Join(" ", rodo.VeicReboque.Select(r => r.Placa))));
                foreach (var condutor in rodo.VeicTracao.Condutor ?? new List<MDFeCondutor>())
                {
                    linhas.Add("Condutor: " + condutor.XNome + "  CPF " + condutor.CPF);
                }
            }
            linhas.Add("Qtd. CT-e " + inf.Tot.QCTe + "  Qtd. NF-e " + inf.Tot.QNFe
                + "  Peso total " + inf.Tot.QCarga.ToString("0.0000", CultureInfo.InvariantCulture)
                + "  Valor da carga " + inf.Tot.vCarga.ToString("0.00", CultureInfo.InvariantCulture));
            foreach (var descarga in inf.InfDoc?.InfMunDescarga ?? new List<MDFeInfMunDescarga>())
            {
                foreach (var cte in descarga.InfCTe ?? new List<MDFeInfCTe>()) linhas.Add("CT-e " + cte.ChCTe + "  " + descarga.XMunDescarga);
                foreach (var nfe in descarga.InfNFe ?? new List<MDFeInfNFe>()) linhas.Add("NF-e " + nfe.ChNFe + "  " + descarga.XMunDescarga);
            }
            string observacao = "Observacoes: " + inf.InfAdic?.InfCpl;
            if (_configuracao.QuebrarLinhasObservacao)
            {
                for (int i = 0; i < observacao.Length; i += LarguraLinha)
                    linhas.Add(observacao.Substring(i, Math.Min(LarguraLinha, observacao.Length - i)));
            }
            else
            {
                linhas.Add(observacao);
            }
            if (_configuracao.DocumentoEncerrado) linhas.Add("MDF-e ENCERRADO");
            if (_configuracao.DocumentoCancelado) linhas.Add("MDF-e CANCELADO");
            if (!string.IsNullOrEmpty(_configuracao.Desenvolvedor)) linhas.Add("Desenvolvido por " + _configuracao.Desenvolvedor);
            return linhas;
        }

        /// <summary>A single A4 page of Helvetica text lines.</summary>
        private static byte[] Pdf(List<string> linhas)
        {
            var conteudo = new StringBuilder("BT /F1 9 Tf 12 TL 36 806 Td\n");
            foreach (var linha in linhas)
            {
                conteudo.Append('(').Append(linha.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)")).Append(") Tj T*\n");
            }
            conteudo.Append("ET");

            var objetos = new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Length " + conteudo.Length + " >>\nstream\n" + conteudo + "\nendstream"
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var posicoes = new List<int>();
            for (int i = 0; i < objetos.Length; i++)
            {
                posicoes.Add(pdf.Length);
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objetos[i]).Append("\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 ").Append(objetos.Length + 1).Append("\n0000000000 65535 f \n");
            foreach (int posicao in posicoes) pdf.Append(posicao.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objetos.Length + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            // Latin-1: one byte per character, so the offsets above are byte offsets.
            return Encoding.GetEncoding(28591).GetBytes(pdf.ToString());
        }
    }
}
