// Stands in for Boleto.Net's text helpers as ArquivoRemessa.cs uses them: fields of fixed width for
// the remittance files (numbers zero-padded on the left, text upper-case without accents, padded with
// blanks on the right).
using System.Globalization;
using System.Linq;
using System.Text;

namespace BoletoNet
{
    public static class Util
    {
        public static string Digitos(string valor)
        {
            return new string((valor ?? string.Empty).Where(char.IsDigit).ToArray());
        }

        /// <summary>The digits of the value in the rightmost positions of the width, zeros before them.</summary>
        public static string Num(string valor, int tamanho)
        {
            var d = Digitos(valor).PadLeft(tamanho, '0');
            return d.Substring(d.Length - tamanho);
        }

        /// <summary>The text upper-case, without accents, cut or padded with blanks to the width.</summary>
        public static string Alfa(string valor, int tamanho)
        {
            var s = new StringBuilder();
            foreach (var c in (valor ?? string.Empty).Trim().Normalize(NormalizationForm.FormD))
                if (CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark)
                    s.Append(c < 128 && !char.IsControl(c) ? char.ToUpperInvariant(c) : ' ');
            var t = s.ToString().PadRight(tamanho);
            return t.Substring(0, tamanho);
        }
    }
}
