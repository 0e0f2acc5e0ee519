// Stands in for SEFAZ (a stub, not SEFAZ): the NF-e/NFC-e, CT-e and MDF-e web services the program
// calls, on one port of 127.0.0.1 (--port, or SEFAZ_PORT; 8089 by default). Every path answers:
// the service is known by the document inside the SOAP 1.2 body (enviNFe, consSitCTe,
// eventoMDFe...). Sefaz.cs checks what it receives (XMLDSig with the certificate in the document,
// the access key) and answers from what it has authorised; it keeps that in memory while it runs.
using System.Net;
using System.Text;

int porta = int.Parse(Environment.GetEnvironmentVariable("SEFAZ_PORT") ?? "8089");
for (int i = 0; i < args.Length - 1; i++)
{
    if (args[i] == "--port") porta = int.Parse(args[i + 1]);
}

var sefaz = new Sefaz();
var ouvinte = new HttpListener();
ouvinte.Prefixes.Add("http://127.0.0.1:" + porta + "/");
ouvinte.Start();
Console.WriteLine("SEFAZ stand-in listening on 127.0.0.1:" + porta);

while (true)
{
    var contexto = ouvinte.GetContext();
    _ = Task.Run(() => Atender(contexto));
}

void Atender(HttpListenerContext contexto)
{
    string pedido;
    using (var leitor = new StreamReader(contexto.Request.InputStream, Encoding.UTF8)) pedido = leitor.ReadToEnd();
    string resposta;
    try
    {
        resposta = sefaz.Responder(pedido, contexto.Request.ContentType);
        contexto.Response.StatusCode = 200;
    }
    catch (Exception ex)
    {
        // A message that is not a SEFAZ request gets a SOAP 1.2 fault, as the real services give.
        resposta = "<soap12:Envelope xmlns:soap12=\"" + Sefaz.Soap12 + "\"><soap12:Body><soap12:Fault><soap12:Code><soap12:Value>soap12:Sender</soap12:Value>"
            + "</soap12:Code><soap12:Reason><soap12:Text xml:lang=\"pt-BR\">" + System.Security.SecurityElement.Escape(ex.Message)
            + "</soap12:Text></soap12:Reason></soap12:Fault></soap12:Body></soap12:Envelope>";
        contexto.Response.StatusCode = 500;
    }
    Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " " + contexto.Request.Url.AbsolutePath + " " + contexto.Response.StatusCode + " " + sefaz.UltimoServico);
    byte[] corpo = Encoding.UTF8.GetBytes(resposta);
    contexto.Response.ContentType = "application/soap+xml; charset=utf-8";
    contexto.Response.ContentLength64 = corpo.Length;
    contexto.Response.OutputStream.Write(corpo, 0, corpo.Length);
    contexto.Response.Close();
}
