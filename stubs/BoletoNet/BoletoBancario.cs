// Stands in for Boleto.Net's BoletoBancario as 002's BoletoBO calls it: holds one slip of a bank and
// renders it as an HTML page (payer's receipt and the bank's payment slip with its
// interleaved-2-of-5 barcode), which the caller turns into a PDF.
using System;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;

namespace BoletoNet
{
    /// <summary>
    /// Holds one slip and renders it as a self-contained HTML page: a payer's receipt and a payment
    /// slip, each headed by the bank name, bank code with check digit and typed line. Setting
    /// Boleto to a non-null slip attaches a new Banco built from CodigoBanco, so CodigoBanco has to
    /// be set first; a code other than 341, 422 or 756 throws there. MontaHtml runs Valida only
    /// while the slip has no barcode yet. It then takes the printed "nosso número", the
    /// agency/payee code and the barcode digits from that Banco. The barcode is drawn as
    /// alternating black and white div strips, 1px for narrow and 3px for wide, from the
    /// interleaved 2-of-5 patterns of its digit pairs.
    /// </summary>
    public class BoletoBancario
    {
        private Boleto _boleto;

        public short CodigoBanco { get; set; }
        public bool MostrarEnderecoCedente { get; set; }
        public bool FormatoCarne { get; set; }

        /// <summary>The slip; setting it gives the slip the bank of CodigoBanco.</summary>
        public Boleto Boleto
        {
            get { return _boleto; }
            set
            {
                _boleto = value;
                if (value != null) value.Banco = new Banco(CodigoBanco);
            }
        }

        public Cedente Cedente => _boleto?.Cedente;

        // Interleaved 2 of 5: n = narrow, w = wide, for the digits 0-9.
        private static readonly string[] Padroes = { "nnwwn", "wnnnw", "nwnnw", "wwnnn", "nnwnw", "wnwnn", "nwwnn", "nnnww", "wnnwn", "nwnwn" };

        public string MontaHtml()
        {
            var b = _boleto ?? throw new InvalidOperationException("BoletoBancario sem boleto.");
            if (string.IsNullOrEmpty(b.CodigoBarra.Codigo)) b.Valida();
            var banco = b.Banco;
            var pt = new CultureInfo("pt-BR");
            string E(string s) => WebUtility.HtmlEncode(s ?? string.Empty);
            string Celula(string rotulo, string valor, string estilo = "") =>
                "<td" + estilo + "><div class=r>" + E(rotulo) + "</div><div class=v>" + E(valor) + "</div></td>";

            var cedente = b.Cedente.Nome + (b.Cedente.MostrarCNPJnoBoleto ? " - CPF/CNPJ: " + b.Cedente.CPFCNPJ : string.Empty);
            var sacado = b.Sacado == null ? string.Empty : b.Sacado.Nome + " - CPF/CNPJ: " + b.Sacado.CPFCNPJ;
            var valor = b.ValorBoleto.ToString("N2", pt);
            var vencimento = b.DataVencimento.ToString("dd/MM/yyyy");
            var cabecalho = "<tr><td class=bn colspan=2>" + E(banco.Nome) + "</td><td class=bc>" + banco.Codigo.ToString("000") + "-" + banco.Digito
                + "</td><td class=ld colspan=3>" + b.CodigoBarra.LinhaDigitavel + "</td></tr>";

            var h = new StringBuilder();
            h.Append("<!DOCTYPE html><html><head><meta charset=\"utf-8\"><style>")
             .Append("body{font-family:Arial,sans-serif;width:660px}table{border-collapse:collapse;width:660px;margin-bottom:8px}")
             .Append("td{border:1px solid #000;padding:1px 3px;vertical-align:top}.r{font-size:8px}.v{font-size:11px;font-weight:bold}")
             .Append(".bn{font-size:16px;font-weight:bold;border:0;border-bottom:2px solid #000}.bc{font-size:18px;font-weight:bold;text-align:center;border-width:0 2px 2px 2px;white-space:nowrap;width:70px}")
             .Append(".ld{font-size:13px;font-weight:bold;text-align:right;border:0;border-bottom:2px solid #000;white-space:nowrap}.corte{border-top:1px dashed #000;margin:10px 0}")
             .Append(".s{font-size:10px}.cb{height:50px;margin-top:4px}.cb div{float:left;height:50px}</style></head><body>");

            // Payer's receipt.
            h.Append("<table>").Append(cabecalho)
             .Append("<tr>").Append(Celula("Cedente", cedente, " colspan=3")).Append(Celula("Agência/Código do Cedente", banco.AgenciaCodigoImpresso(b)))
             .Append(Celula("Nosso Número", banco.NossoNumeroImpresso(b))).Append(Celula("Vencimento", vencimento)).Append("</tr>")
             .Append("<tr>").Append(Celula("Sacado", sacado, " colspan=3")).Append(Celula("Nº do Documento", b.NumeroDocumento))
             .Append(Celula("Data do Documento", b.DataDocumento.ToString("dd/MM/yyyy"))).Append(Celula("(=) Valor do Documento", valor)).Append("</tr>")
             .Append("</table><div class=s>Recibo do Sacado</div><div class=corte></div>");

            // Bank's payment slip.
            h.Append("<table>").Append(cabecalho)
             .Append("<tr>").Append(Celula("Local de Pagamento", b.LocalPagamento, " colspan=5")).Append(Celula("Vencimento", vencimento)).Append("</tr>")
             .Append("<tr>").Append(Celula("Cedente", cedente + (MostrarEnderecoCedente ? " - " + b.Cedente.Endereco : string.Empty), " colspan=5"))
             .Append(Celula("Agência/Código do Cedente", banco.AgenciaCodigoImpresso(b))).Append("</tr>")
             .Append("<tr>").Append(Celula("Data do Documento", b.DataDocumento.ToString("dd/MM/yyyy"))).Append(Celula("Nº do Documento", b.NumeroDocumento))
             .Append(Celula("Espécie Doc.", b.EspecieDocumento?.Sigla)).Append(Celula("Aceite", "N"))
             .Append(Celula("Data do Processamento", b.DataProcessamento.ToString("dd/MM/yyyy"))).Append(Celula("Nosso Número", banco.NossoNumeroImpresso(b))).Append("</tr>")
             .Append("<tr>").Append(Celula("Uso do Banco", "")).Append(Celula("Carteira", b.Carteira)).Append(Celula("Espécie", "R$"))
             .Append(Celula("Quantidade", "")).Append(Celula("Valor", "")).Append(Celula("(=) Valor do Documento", valor)).Append("</tr>")
             .Append("<tr><td colspan=5 rowspan=4><div class=r>Instruções (texto de responsabilidade do cedente)</div>");
            foreach (var i in b.Instrucoes.Where(i => !string.IsNullOrWhiteSpace(i.Descricao)))
                h.Append("<div class=s>").Append(E(i.Descricao)).Append("</div>");
            h.Append("</td>").Append(Celula("(-) Desconto/Abatimento", "")).Append("</tr>")
             .Append("<tr>").Append(Celula("(+) Mora/Multa", "")).Append("</tr>")
             .Append("<tr>").Append(Celula("(+) Outros Acréscimos", "")).Append("</tr>")
             .Append("<tr>").Append(Celula("(=) Valor Cobrado", "")).Append("</tr>")
             .Append("<tr><td colspan=6><div class=r>Sacado</div><div class=v>").Append(E(sacado)).Append("</div><div class=s>")
             .Append(E(b.Sacado?.Endereco?.ToString())).Append("</div></td></tr></table>")
             .Append("<div class=s>Autenticação Mecânica - Ficha de Compensação</div>");

            // Barcode: start nnnn, digit pairs (first digit in the bars, second in the spaces), stop wnn.
            var barras = new StringBuilder("nnnn");
            var codigo = b.CodigoBarra.Codigo;
            for (var p = 0; p < codigo.Length; p += 2)
            {
                string barra = Padroes[codigo[p] - '0'], espaco = Padroes[codigo[p + 1] - '0'];
                for (var k = 0; k < 5; k++) barras.Append(barra[k]).Append(espaco[k]);
            }
            barras.Append("wnn");
            h.Append("<div class=cb>");
            for (var k = 0; k < barras.Length; k++)
                h.Append("<div style=\"width:").Append(barras[k] == 'w' ? 3 : 1).Append("px;background:").Append(k % 2 == 0 ? "#000" : "#fff").Append("\"></div>");
            h.Append("</div><div class=corte></div></body></html>");
            return h.ToString();
        }
    }
}
