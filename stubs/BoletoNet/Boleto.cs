// Stands in for Boleto.Net (namespace BoletoNet) as 002's BoletoBO calls it: the slip's parts
// (cedente, sacado, address, instructions, remittance data) and Valida, which works out the barcode
// and typed line by the FEBRABAN rules (see Banco.cs). ArquivoRemessa.cs writes the remittance files.
using System;
using System.Collections.Generic;
using System.Linq;

namespace BoletoNet
{
    public class Endereco
    {
        public string End { get; set; }
        public string Numero { get; set; }
        public string Bairro { get; set; }
        public string Cidade { get; set; }
        public string CEP { get; set; }
        public string UF { get; set; }

        public override string ToString()
        {
            return string.Join(" - ", new[] { Juntar(End, Numero), Bairro, Juntar(Cidade, UF, "/"), CEP }
                .Where(p => !string.IsNullOrWhiteSpace(p)));
        }

        private static string Juntar(string a, string b, string separador = ", ")
        {
            return string.IsNullOrWhiteSpace(b) || b == "0" ? a : a + separador + b;
        }
    }

    public class ContaBancaria
    {
        public string Agencia { get; set; }
        public string DigitoAgencia { get; set; }
        public string Conta { get; set; }
        public string DigitoConta { get; set; }
    }

    /// <summary>The payee (beneficiário) and its bank account.</summary>
    public class Cedente
    {
        public Cedente(string cpfcnpj, string nome, string agencia, string conta, string digitoConta)
            : this(cpfcnpj, nome, agencia, string.Empty, conta, digitoConta)
        {
        }

        public Cedente(string cpfcnpj, string nome, string agencia, string digitoAgencia, string conta, string digitoConta)
        {
            CPFCNPJ = cpfcnpj;
            Nome = nome;
            ContaBancaria = new ContaBancaria { Agencia = agencia, DigitoAgencia = digitoAgencia, Conta = conta, DigitoConta = digitoConta };
            Endereco = new Endereco();
        }

        public string CPFCNPJ { get; set; }
        public string Nome { get; set; }
        public ContaBancaria ContaBancaria { get; set; }
        /// <summary>Payee code at the bank (Sicoob: client code, with DigitoCedente).</summary>
        public string Codigo { get; set; }
        public string DigitoCedente { get; set; }
        public string Carteira { get; set; }
        public Endereco Endereco { get; set; }
        public bool MostrarCNPJnoBoleto { get; set; }
    }

    /// <summary>The payer.</summary>
    public class Sacado
    {
        public Sacado(string cpfcnpj, string nome)
        {
            CPFCNPJ = cpfcnpj;
            Nome = nome;
            Endereco = new Endereco();
        }

        public string CPFCNPJ { get; set; }
        public string Nome { get; set; }
        public Endereco Endereco { get; set; }
    }

    public class EspecieDocumento
    {
        public EspecieDocumento(int codigoBanco, string codigo)
        {
            CodigoBanco = codigoBanco;
            Codigo = codigo;
        }

        public int CodigoBanco { get; }
        public string Codigo { get; }
        /// <summary>Code 1 is the trade bill (duplicata mercantil, DM).</summary>
        public string Sigla => Codigo == "1" ? "DM" : Codigo;
    }

    /// <summary>An instruction to the bank: its code, a number of days and the text printed on the slip.</summary>
    public class Instrucao
    {
        public Instrucao(int codigo, int nrDias)
        {
            Codigo = codigo;
            QuantidadeDias = nrDias;
            Descricao = string.Empty;
        }

        public int Codigo { get; set; }
        public int QuantidadeDias { get; set; }
        public string Descricao { get; set; }
    }

    public class Instrucao_Itau : Instrucao
    {
        public Instrucao_Itau(int codigo, int nrDias) : base(codigo, nrDias) { }
    }

    public class Instrucao_Safra : Instrucao
    {
        public Instrucao_Safra(int codigo, int nrDias) : base(codigo, nrDias) { }
    }

    public class Instrucao_Sicoob : Instrucao
    {
        public Instrucao_Sicoob(int codigo, int nrDias) : base(codigo, nrDias) { }
    }

    /// <summary>Remittance data of a slip: environment and movement code (1 = new slip).</summary>
    public class Remessa
    {
        public enum TipoAmbiemte { Homologação, Produção }

        public TipoAmbiemte Ambiente { get; set; } = TipoAmbiemte.Produção;
        public string CodigoOcorrencia { get; set; } = "1";
    }

    public class CodigoBarra
    {
        /// <summary>The 44 digits of the barcode.</summary>
        public string Codigo { get; internal set; }
        public string LinhaDigitavel { get; internal set; }
    }

    public class Boletos : List<Boleto>
    {
    }

    public class Boleto
    {
        public Boleto(DateTime dataVencimento, decimal valorBoleto, string carteira, string nossoNumero, Cedente cedente, EspecieDocumento especieDocumento)
        {
            DataVencimento = dataVencimento;
            ValorBoleto = valorBoleto;
            Carteira = carteira;
            NossoNumero = nossoNumero;
            Cedente = cedente;
            EspecieDocumento = especieDocumento;
            DataDocumento = DateTime.Today;
            DataProcessamento = DateTime.Today;
            NumeroParcela = 1;
            Instrucoes = new List<Instrucao>();
            CodigoBarra = new CodigoBarra();
        }

        public DateTime DataVencimento { get; set; }
        public decimal ValorBoleto { get; set; }
        public string Carteira { get; set; }
        public string NossoNumero { get; set; }
        public Cedente Cedente { get; set; }
        public EspecieDocumento EspecieDocumento { get; set; }
        public string NumeroDocumento { get; set; }
        public DateTime DataDocumento { get; set; }
        public DateTime DataProcessamento { get; set; }
        public Sacado Sacado { get; set; }
        public string LocalPagamento { get; set; }
        public decimal PercMulta { get; set; }
        public decimal ValorMulta { get; set; }
        /// <summary>Interest per day, as an amount.</summary>
        public decimal JurosMora { get; set; }
        /// <summary>Interest per month, as a percentage.</summary>
        public decimal PercJurosMora { get; set; }
        public DateTime DataJurosMora { get; set; }
        public List<Instrucao> Instrucoes { get; set; }
        public string TipoModalidade { get; set; }
        public int ModalidadeCobranca { get; set; }
        public int NumeroParcela { get; set; }
        public Remessa Remessa { get; set; }
        /// <summary>Puts the instruction texts into the remittance's message fields (CNAB240).</summary>
        public bool IcGerarMensagemVariavelRemessa { get; set; }
        public CodigoBarra CodigoBarra { get; }
        /// <summary>Check digit of NossoNumero, set by Valida.</summary>
        public string DigitoNossoNumero { get; internal set; }
        /// <summary>Set when the slip is given to a BoletoBancario.</summary>
        public Banco Banco { get; set; }

        /// <summary>Interest of one day: JurosMora, or the monthly rate spread over 30 days.</summary>
        internal decimal JurosDia => JurosMora > 0 ? JurosMora : Math.Round(ValorBoleto * PercJurosMora / 100m / 30m, 2);

        /// <summary>Checks the slip and works out its barcode and typed line.</summary>
        public void Valida()
        {
            if (Banco == null) throw new InvalidOperationException("Boleto sem banco: atribua-o a um BoletoBancario.");
            if (Cedente == null) throw new InvalidOperationException("Boleto sem cedente.");
            if (ValorBoleto < 0 || ValorBoleto >= 100000000m) throw new InvalidOperationException("Valor do boleto fora da faixa: " + ValorBoleto);
            Banco.GerarCodigoBarra(this);
        }
    }
}
