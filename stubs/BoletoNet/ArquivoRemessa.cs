// Stands in for Boleto.Net's ArquivoRemessa: writes the CNAB 400 (header, one detail per slip,
// trailer) and CNAB 240 (file header, batch header, segments P and Q per slip, batch and file
// trailers) remittance files after the FEBRABAN / bank layouts.
using System;
using System.IO;
using System.Text;

namespace BoletoNet
{
    public enum TipoArquivo { CNAB240 = 240, CNAB400 = 400 }

    public class ArquivoRemessa
    {
        public ArquivoRemessa(TipoArquivo tipoArquivo) { TipoArquivo = tipoArquivo; }

        public TipoArquivo TipoArquivo { get; }

        static string N(object v, int t) => Util.Num(Convert.ToString(v), t);
        static string A(string v, int t) => Util.Alfa(v, t);
        static string Valor(decimal v, int t) => N(((long)Math.Round(v * 100)).ToString(), t);
        static string Data6(DateTime d) => d == DateTime.MinValue ? "000000" : d.ToString("ddMMyy");
        static string Data8(DateTime d) => d == DateTime.MinValue ? "00000000" : d.ToString("ddMMyyyy");
        static string TipoInscricao(string doc) => Util.Digitos(doc).Length == 14 ? "02" : "01";

        public bool ValidarArquivoRemessa(string numeroConvenio, IBanco banco, Cedente cedente, Boletos boletos, int numeroArquivoRemessa, out string mensagem)
        {
            var m = new StringBuilder();
            if (banco == null) m.AppendLine("Banco não informado.");
            if (cedente == null) m.AppendLine("Cedente não informado.");
            if (boletos == null || boletos.Count == 0) m.AppendLine("Nenhum boleto para a remessa.");
            else
                foreach (var b in boletos)
                {
                    if (b.Sacado == null) m.AppendLine("Boleto " + b.NumeroDocumento + ": sacado não informado.");
                    if (Util.Digitos(b.NossoNumero).Length == 0) m.AppendLine("Boleto " + b.NumeroDocumento + ": nosso número não informado.");
                }
            mensagem = m.ToString();
            return mensagem.Length == 0;
        }

        public void GerarArquivoRemessa(string numeroConvenio, IBanco banco, Cedente cedente, Boletos boletos, Stream arquivo, int numeroArquivoRemessa)
        {
            if (!ValidarArquivoRemessa(numeroConvenio, banco, cedente, boletos, numeroArquivoRemessa, out string erro))
                throw new Exception(erro);
            // In this stub, every bank gets one shared CNAB 400 or CNAB 240 layout built here,
            // with a bank-specific branch only for Itaú's company field. Boleto.Net's
            // ArquivoRemessa instead builds the header, detail and trailer records through each
            // bank's own remittance methods.
            var linhas = TipoArquivo == TipoArquivo.CNAB400
                ? Cnab400(numeroConvenio, banco, cedente, boletos)
                : Cnab240(numeroConvenio, banco, cedente, boletos, numeroArquivoRemessa);
            var w = new StreamWriter(arquivo, Encoding.GetEncoding("ISO-8859-1"));
            foreach (var l in linhas) { w.Write(l); w.Write("\r\n"); }
            w.Flush();
        }

        static string Linha(StringBuilder s, int tamanho)
        {
            if (s.Length != tamanho) throw new Exception($"Registro de remessa com {s.Length} posições, esperado {tamanho}.");
            return s.ToString();
        }

        // ---- CNAB 400 ----
        static string EmpresaCnab400(IBanco banco, Cedente c, string convenio)
        {
            // positions 27-46: Itau keeps agência(4) 00 conta(5) DAC(1) and 8 blanks; others the company code.
            if (banco.Codigo == 341)
                return N(c.ContaBancaria.Agencia, 4) + "00" + N(c.ContaBancaria.Conta, 5) + N(c.ContaBancaria.DigitoConta, 1) + new string(' ', 8);
            string codigo = !string.IsNullOrEmpty(c.Codigo) ? c.Codigo : convenio;
            return N(N(c.ContaBancaria.Agencia, 5) + N(codigo, 9), 14) + new string(' ', 6);
        }

        System.Collections.Generic.List<string> Cnab400(string convenio, IBanco banco, Cedente c, Boletos boletos)
        {
            var r = new System.Collections.Generic.List<string>();
            int seq = 1;
            var h = new StringBuilder();
            h.Append("0").Append("1").Append("REMESSA").Append("01").Append(A("COBRANCA", 15)).Append(EmpresaCnab400(banco, c, convenio))
             .Append(A(c.Nome, 30)).Append(N(banco.Codigo, 3)).Append(A(banco.Nome, 15)).Append(Data6(DateTime.Today))
             .Append(new string(' ', 294)).Append(N(seq++, 6));
            r.Add(Linha(h, 400));
            foreach (var b in boletos)
            {
                if (string.IsNullOrEmpty(b.DigitoNossoNumero)) b.Valida();
                var s = b.Sacado;
                var d = new StringBuilder();
                d.Append("1").Append(TipoInscricao(c.CPFCNPJ)).Append(N(c.CPFCNPJ, 14)).Append(EmpresaCnab400(banco, c, convenio).Substring(0, 16))
                 .Append("0000").Append(A(b.NumeroDocumento, 25)).Append(N(b.NossoNumero, 8))
                 .Append(N("0", 13)).Append(N(b.Carteira, 3)).Append(new string(' ', 21)).Append("I").Append(N(b.Remessa?.CodigoOcorrencia ?? "1", 2))
                 .Append(A(b.NumeroDocumento, 10)).Append(Data6(b.DataVencimento)).Append(Valor(b.ValorBoleto, 13)).Append(N(banco.Codigo, 3))
                 .Append(N("0", 5)).Append(N(b.EspecieDocumento?.Codigo ?? "1", 2)).Append("N").Append(Data6(b.DataDocumento))
                 .Append(N(b.Instrucoes.Count > 0 ? b.Instrucoes[0].Codigo : 0, 2)).Append(N(b.Instrucoes.Count > 1 ? b.Instrucoes[1].Codigo : 0, 2))
                 .Append(Valor(b.JurosMora != 0 ? b.JurosMora : Math.Round(b.ValorBoleto * b.PercJurosMora / 100 / 30, 2), 13))
                 .Append("000000").Append(N("0", 13)).Append(N("0", 13)).Append(N("0", 13))
                 .Append(TipoInscricao(s.CPFCNPJ)).Append(N(s.CPFCNPJ, 14)).Append(A(s.Nome, 30)).Append(new string(' ', 10))
                 .Append(A(s.Endereco.End + " " + s.Endereco.Numero, 40)).Append(A(s.Endereco.Bairro, 12)).Append(N(s.Endereco.CEP, 8))
                 .Append(A(s.Endereco.Cidade, 15)).Append(A(s.Endereco.UF, 2)).Append(new string(' ', 30)).Append(new string(' ', 4))
                 .Append(Data6(b.DataJurosMora)).Append(N(b.Instrucoes.Count > 0 ? b.Instrucoes[0].QuantidadeDias : 0, 2)).Append(" ").Append(N(seq++, 6));
                r.Add(Linha(d, 400));
                if (b.PercMulta > 0 || b.ValorMulta > 0)
                {
                    // type 2: fine after due date
                    var m = new StringBuilder();
                    m.Append("2").Append(b.ValorMulta > 0 ? "1" : "2").Append(Data8(b.DataVencimento.AddDays(1)))
                     .Append(b.ValorMulta > 0 ? Valor(b.ValorMulta, 13) : Valor(b.PercMulta, 13)).Append(new string(' ', 371)).Append(N(seq++, 6));
                    r.Add(Linha(m, 400));
                }
            }
            var t = new StringBuilder();
            t.Append("9").Append(new string(' ', 393)).Append(N(seq, 6));
            r.Add(Linha(t, 400));
            return r;
        }

        // ---- CNAB 240 ----
        System.Collections.Generic.List<string> Cnab240(string convenio, IBanco banco, Cedente c, Boletos boletos, int nsa)
        {
            var r = new System.Collections.Generic.List<string>();
            string bc = N(banco.Codigo, 3);
            string insc = TipoInscricao(c.CPFCNPJ).Substring(1);
            string conta = N(c.ContaBancaria.Agencia, 5) + A(c.ContaBancaria.DigitoAgencia, 1) + N(c.ContaBancaria.Conta, 12) + A(c.ContaBancaria.DigitoConta, 1) + " ";
            var h = new StringBuilder();
            h.Append(bc).Append("0000").Append("0").Append(new string(' ', 9)).Append(insc).Append(N(c.CPFCNPJ, 14)).Append(A(convenio, 20))
             .Append(conta).Append(A(c.Nome, 30)).Append(A(banco.Nome, 30)).Append(new string(' ', 10)).Append("1")
             .Append(Data8(DateTime.Today)).Append(DateTime.Now.ToString("HHmmss")).Append(N(nsa, 6)).Append("081").Append("00000")
             .Append(new string(' ', 20)).Append(new string(' ', 20)).Append(new string(' ', 29));
            r.Add(Linha(h, 240));
            var hl = new StringBuilder();
            hl.Append(bc).Append("0001").Append("1").Append("R").Append("01").Append("  ").Append("040").Append(" ").Append(insc).Append(N(c.CPFCNPJ, 15))
              .Append(A(convenio, 20)).Append(conta).Append(A(c.Nome, 30)).Append(new string(' ', 40)).Append(new string(' ', 40))
              .Append(N(nsa, 8)).Append(Data8(DateTime.Today)).Append("00000000").Append(new string(' ', 33));
            r.Add(Linha(hl, 240));
            int reg = 0;
            foreach (var b in boletos)
            {
                if (string.IsNullOrEmpty(b.DigitoNossoNumero)) b.Valida();
                var p = new StringBuilder();
                string nosso = N(b.NossoNumero, 9) + b.DigitoNossoNumero;
                p.Append(bc).Append("0001").Append("3").Append(N(++reg, 5)).Append("P").Append(" ").Append(N(b.Remessa?.CodigoOcorrencia ?? "1", 2))
                 .Append(conta).Append(A(nosso + N(b.NumeroParcela, 2) + N(b.TipoModalidade, 2) + "4", 20)).Append(N(b.Carteira, 1)).Append("0").Append(" ")
                 .Append("2").Append("2").Append(A(b.NumeroDocumento, 15)).Append(Data8(b.DataVencimento)).Append(Valor(b.ValorBoleto, 15))
                 .Append("00000").Append(" ").Append(N(b.EspecieDocumento?.Codigo ?? "2", 2)).Append("N").Append(Data8(b.DataDocumento))
                 .Append(b.PercJurosMora > 0 ? "2" : "3").Append(Data8(b.PercJurosMora > 0 ? b.DataJurosMora : DateTime.MinValue))
                 .Append(Valor(b.PercJurosMora, 15)).Append("0").Append("00000000").Append(Valor(0, 15)).Append(Valor(0, 15)).Append(Valor(0, 15))
                 .Append(A(b.NumeroDocumento, 25)).Append("3").Append("00").Append("0").Append("000").Append("09").Append(N("0", 10)).Append(" ");
                r.Add(Linha(p, 240));
                var s = b.Sacado;
                var q = new StringBuilder();
                q.Append(bc).Append("0001").Append("3").Append(N(++reg, 5)).Append("Q").Append(" ").Append(N(b.Remessa?.CodigoOcorrencia ?? "1", 2))
                 .Append(TipoInscricao(s.CPFCNPJ).Substring(1)).Append(N(s.CPFCNPJ, 15)).Append(A(s.Nome, 40)).Append(A(s.Endereco.End + " " + s.Endereco.Numero, 40))
                 .Append(A(s.Endereco.Bairro, 15)).Append(N(s.Endereco.CEP, 8)).Append(A(s.Endereco.Cidade, 15)).Append(A(s.Endereco.UF, 2))
                 .Append("0").Append(N("0", 15)).Append(new string(' ', 40)).Append("000").Append(new string(' ', 20)).Append(new string(' ', 8));
                r.Add(Linha(q, 240));
                if (b.PercMulta > 0 || b.ValorMulta > 0)
                {
                    var rr = new StringBuilder();
                    rr.Append(bc).Append("0001").Append("3").Append(N(++reg, 5)).Append("R").Append(" ").Append(N(b.Remessa?.CodigoOcorrencia ?? "1", 2))
                      .Append("0").Append("00000000").Append(Valor(0, 15)).Append("0").Append("00000000").Append(Valor(0, 15))
                      .Append(b.PercMulta > 0 ? "2" : "1").Append(Data8(b.DataVencimento.AddDays(1))).Append(b.PercMulta > 0 ? Valor(b.PercMulta, 15) : Valor(b.ValorMulta, 15))
                      .Append(new string(' ', 10)).Append(new string(' ', 40)).Append(new string(' ', 40)).Append(new string(' ', 20))
                      .Append("00000000").Append("000").Append("00000").Append(" ").Append(N("0", 12)).Append(" ").Append(" ").Append("0").Append(new string(' ', 9));
                    r.Add(Linha(rr, 240));
                }
            }
            var tl = new StringBuilder();
            tl.Append(bc).Append("0001").Append("5").Append(new string(' ', 9)).Append(N(reg + 2, 6)).Append(N(boletos.Count, 6))
              .Append(Valor(SomaValores(boletos), 17)).Append(N("0", 6)).Append(N("0", 17)).Append(N("0", 6)).Append(N("0", 17)).Append(N("0", 6)).Append(N("0", 17))
              .Append(new string(' ', 8)).Append(new string(' ', 117));
            r.Add(Linha(tl, 240));
            var t = new StringBuilder();
            t.Append(bc).Append("9999").Append("9").Append(new string(' ', 9)).Append(N(1, 6)).Append(N(reg + 4, 6)).Append(N("0", 6)).Append(new string(' ', 205));
            r.Add(Linha(t, 240));
            return r;
        }

        static decimal SomaValores(Boletos boletos)
        {
            decimal s = 0;
            foreach (var b in boletos) s += b.ValorBoleto;
            return s;
        }
    }
}
