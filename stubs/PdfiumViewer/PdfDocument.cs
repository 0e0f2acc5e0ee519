// Stands in for PdfiumViewer's PdfDocument as 002 calls it: Load a PDF file and print it through
// CreatePrintDocument().Print(). The printer is a device, so a plain stand-in takes its place: each
// copy of the document is written to the spool folder named by the appSetting
// "PdfiumViewer.PastaImpressao" (default: <temp>/impressoes), as <printer>_<time>_<copy>.pdf.
using System;
using System.Configuration;
using System.Drawing.Printing;
using System.IO;
using System.Text;

namespace PdfiumViewer
{
    public class PdfDocument : IDisposable
    {
        private readonly byte[] _conteudo;

        private PdfDocument(byte[] conteudo)
        {
            _conteudo = conteudo;
        }

        /// <summary>Reads the file; throws when it is missing or is not a PDF.</summary>
        public static PdfDocument Load(string path)
        {
            var conteudo = File.ReadAllBytes(path);
            if (conteudo.Length < 5 || Encoding.ASCII.GetString(conteudo, 0, 5) != "%PDF-")
                throw new InvalidDataException("O arquivo não é um PDF: " + path);
            return new PdfDocument(conteudo);
        }

        public PrintDocument CreatePrintDocument()
        {
            return new DocumentoImpressao(_conteudo);
        }

        public void Dispose()
        {
        }

        private class DocumentoImpressao : PrintDocument
        {
            private readonly byte[] _conteudo;

            public DocumentoImpressao(byte[] conteudo)
            {
                _conteudo = conteudo;
            }

            // The job goes to the spool folder and the print run stops there, before a print
            // controller would look for a real printer.
            protected override void OnBeginPrint(PrintEventArgs e)
            {
                base.OnBeginPrint(e);
                if (e.Cancel) return;
                var pasta = ConfigurationManager.AppSettings["PdfiumViewer.PastaImpressao"];
                if (string.IsNullOrEmpty(pasta)) pasta = Path.Combine(Path.GetTempPath(), "impressoes");
                Directory.CreateDirectory(pasta);
                var impressora = PrinterSettings.PrinterName ?? string.Empty;
                foreach (var c in Path.GetInvalidFileNameChars()) impressora = impressora.Replace(c, '_');
                var momento = DateTime.Now.ToString("yyyyMMddHHmmssfff");
                for (var copia = 1; copia <= Math.Max((int)PrinterSettings.Copies, 1); copia++)
                    File.WriteAllBytes(Path.Combine(pasta, impressora + "_" + momento + "_" + copia + ".pdf"), _conteudo);
                e.Cancel = true;
            }
        }
    }
}
