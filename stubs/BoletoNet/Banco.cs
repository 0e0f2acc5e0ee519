// Stands in for Boleto.Net's banks (Banco, IBanco) as 002's BoletoBO uses them: banks 341, 422 and
// 756. The barcode and typed line follow the FEBRABAN rules (due-date factor, check digits by modulus
// 10 and 11); each bank's free field and "nosso número" check digit follow that bank's rules.
using System;
using System.Linq;

namespace BoletoNet
{
    public interface IBanco
    {
        int Codigo { get; }
        string Digito { get; }
        string Nome { get; }
    }

    public class Banco : IBanco
    {
        private static readonly DateTime DataBaseFator = new DateTime(1997, 10, 7);

        public Banco(int codigo)
        {
            Codigo = codigo;
            switch (codigo)
            {
                case 341: Nome = "Itaú"; break;
                case 422: Nome = "Safra"; break;
                case 756: Nome = "Sicoob"; break;
                default: throw new NotImplementedException("Banco não implementado: " + codigo);
            }
            Digito = Modulo11(codigo.ToString("000"), 9, 0, 0).ToString();
        }

        public int Codigo { get; }
        public string Digito { get; }
        public string Nome { get; }

        internal void GerarCodigoBarra(Boleto boleto)
        {
            var livre = CampoLivre(boleto);
            var fator = FatorVencimento(boleto.DataVencimento).ToString("0000");
            var valor = ((long)Math.Round(boleto.ValorBoleto * 100m)).ToString().PadLeft(10, '0');
            var inicio = Codigo.ToString("000") + "9";
            var dv = Modulo11(inicio + fator + valor + livre, 9, 1, 1).ToString();
            boleto.CodigoBarra.Codigo = inicio + dv + fator + valor + livre;
            var nn = NossoNumeroComDigito(boleto);
            boleto.DigitoNossoNumero = nn.Substring(nn.Length - 1);

            var c1 = inicio + livre.Substring(0, 5);
            c1 += Modulo10(c1);
            var c2 = livre.Substring(5, 10);
            c2 += Modulo10(c2);
            var c3 = livre.Substring(15, 10);
            c3 += Modulo10(c3);
            boleto.CodigoBarra.LinhaDigitavel = c1.Substring(0, 5) + "." + c1.Substring(5) + " " + c2.Substring(0, 5) + "." + c2.Substring(5) + " "
                + c3.Substring(0, 5) + "." + c3.Substring(5) + " " + dv + " " + fator + valor;
        }

        /// <summary>Days from 07/10/1997 to the due date; after 9999 the count starts again at 1000 (22/02/2025).</summary>
        internal static int FatorVencimento(DateTime vencimento)
        {
            var dias = (int)(vencimento.Date - DataBaseFator).TotalDays;
            return dias <= 9999 ? dias : (dias - 1000) % 9000 + 1000;
        }

        /// <summary>The 25 digits the bank puts in positions 20-44 of the barcode.</summary>
        internal string CampoLivre(Boleto b)
        {
            switch (Codigo)
            {
                case 341:
                    {
                        var carteira = Digitos(b.Carteira, 3, "carteira");
                        return carteira + NossoNumeroComDigito(b) + AgenciaConta(b) + "000";
                    }
                case 422:
                    return "7" + Digitos(b.Cedente.ContaBancaria.Agencia, 5, "agência") + Digitos(b.Cedente.ContaBancaria.Conta, 9, "conta") + NossoNumeroComDigito(b) + "2";
                default:
                    return Digitos(b.Carteira, 1, "carteira") + Digitos(b.Cedente.ContaBancaria.Agencia, 4, "cooperativa") + Digitos(b.TipoModalidade ?? "01", 2, "modalidade")
                        + CodigoCliente(b) + NossoNumeroComDigito(b) + Digitos(b.NumeroParcela.ToString(), 3, "parcela");
            }
        }

        /// <summary>The "nosso número" followed by its check digit, as the bank reads it.</summary>
        internal string NossoNumeroComDigito(Boleto b)
        {
            switch (Codigo)
            {
                case 341:
                    {
                        var carteira = Digitos(b.Carteira, 3, "carteira");
                        var nn = Digitos(b.NossoNumero, 8, "nosso número");
                        // Portfolios 126, 131, 146, 150 and 168 leave agency and account out of the digit.
                        var baseDv = new[] { "126", "131", "146", "150", "168" }.Contains(carteira) ? carteira + nn : AgenciaConta(b).Substring(0, 9) + carteira + nn;
                        return nn + Modulo10(baseDv);
                    }
                case 422:
                    {
                        var nn = Digitos(b.NossoNumero, 8, "nosso número");
                        var resto = Soma11(nn, 9) % 11;
                        return nn + (resto == 0 ? 1 : resto == 1 ? 0 : 11 - resto);
                    }
                default:
                    {
                        // Sicoob: weights 3, 1, 9, 7 over cooperative (4), client (10) and number (7).
                        var nn = Digitos(b.NossoNumero, 7, "nosso número");
                        var sequencia = Digitos(b.Cedente.ContaBancaria.Agencia, 4, "cooperativa") + CodigoCliente(b).PadLeft(10, '0') + nn;
                        var pesos = new[] { 3, 1, 9, 7 };
                        var soma = sequencia.Select((c, i) => (c - '0') * pesos[i % 4]).Sum();
                        var resto = soma % 11;
                        return nn + (resto <= 1 ? 0 : 11 - resto);
                    }
            }
        }

        /// <summary>"Nosso número" as printed on the slip.</summary>
        internal string NossoNumeroImpresso(Boleto b)
        {
            var nn = NossoNumeroComDigito(b);
            var semDv = nn.Substring(0, nn.Length - 1) + "-" + nn.Substring(nn.Length - 1);
            return Codigo == 341 ? Digitos(b.Carteira, 3, "carteira") + "/" + semDv : semDv;
        }

        /// <summary>Agency and payee code as printed on the slip.</summary>
        internal string AgenciaCodigoImpresso(Boleto b)
        {
            switch (Codigo)
            {
                case 341:
                    {
                        var ac = AgenciaConta(b);
                        return ac.Substring(0, 4) + "/" + ac.Substring(4, 5) + "-" + ac.Substring(9);
                    }
                case 422:
                    return Digitos(b.Cedente.ContaBancaria.Agencia, 5, "agência") + "/" + Digitos(b.Cedente.ContaBancaria.Conta, 9, "conta");
                default:
                    return Digitos(b.Cedente.ContaBancaria.Agencia, 4, "cooperativa") + "/" + CodigoCliente(b);
            }
        }

        /// <summary>Itaú: agency (4), account (5) and their check digit by modulus 10.</summary>
        private static string AgenciaConta(Boleto b)
        {
            var ac = Digitos(b.Cedente.ContaBancaria.Agencia, 4, "agência") + Digitos(b.Cedente.ContaBancaria.Conta, 5, "conta");
            return ac + Modulo10(ac);
        }

        /// <summary>Sicoob: the client code with its digit (7 digits).</summary>
        private static string CodigoCliente(Boleto b)
        {
            return Digitos((b.Cedente.Codigo ?? string.Empty) + (b.Cedente.DigitoCedente ?? string.Empty), 7, "código do cedente");
        }

        /// <summary>Only the digits of the value, zero-padded to the size; more digits than that is an error.</summary>
        internal static string Digitos(string valor, int tamanho, string campo)
        {
            var d = new string((valor ?? string.Empty).Where(char.IsDigit).ToArray());
            if (d.Length == 0 || d.Length > tamanho)
                throw new InvalidOperationException("Campo " + campo + " inválido para o boleto: '" + valor + "' (até " + tamanho + " dígitos).");
            return d.PadLeft(tamanho, '0');
        }

        internal static int Modulo10(string numero)
        {
            int soma = 0, peso = 2;
            for (var i = numero.Length - 1; i >= 0; i--)
            {
                var p = (numero[i] - '0') * peso;
                soma += p > 9 ? p - 9 : p;
                peso = peso == 2 ? 1 : 2;
            }
            return (10 - soma % 10) % 10;
        }

        private static int Soma11(string numero, int pesoMaximo)
        {
            int soma = 0, peso = 2;
            for (var i = numero.Length - 1; i >= 0; i--)
            {
                soma += (numero[i] - '0') * peso;
                peso = peso == pesoMaximo ? 2 : peso + 1;
            }
            return soma;
        }

        /// <summary>Modulus 11, weights 2..pesoMaximo from the right; a result of 10 or 11 becomes seDez or
        /// seOnze (0 and 0 for the bank's digit, 1 and 1 for the barcode's).</summary>
        private static int Modulo11(string numero, int pesoMaximo, int seDez, int seOnze)
        {
            var dv = 11 - Soma11(numero, pesoMaximo) % 11;
            return dv == 11 ? seOnze : dv == 10 ? seDez : dv;
        }
    }
}
