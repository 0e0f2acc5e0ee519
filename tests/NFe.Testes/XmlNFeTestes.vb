Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Xml
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports Xunit

''' <summary>
''' The xmlNFe database as ./start makes it (002_BriviLioValor/sql/xmlNFe.sql on the SQL Server
''' stand-in, a free loopback port), with the setting DsConexaoXmlNFe pointing at it.
''' </summary>
Public Class BancoXmlNFe
    Implements IDisposable

    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "xmlnfe-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Servidor As Process

    Public Sub New()
        Directory.CreateDirectory(Pasta)
        Dim Livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Livre.Start()
        Dim Porta As Integer = CType(Livre.LocalEndpoint, IPEndPoint).Port
        Livre.Stop()
        Dim Raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(Raiz.FullName, "BriviLio.sln"))
            Raiz = Raiz.Parent
        Loop
        Servidor = Process.Start(New ProcessStartInfo("dotnet", "stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll --fresh --port " & Porta &
            " --db """ & Path.Combine(Pasta, "banco.db") & """ --load 002_BriviLioValor/sql/xmlNFe.sql") With {
            .WorkingDirectory = Raiz.FullName, .UseShellExecute = False, .RedirectStandardOutput = True})
        Do
            Dim Linha As String = Servidor.StandardOutput.ReadLine()
            If Linha Is Nothing Then Throw New Exception("O SQL Server de teste não iniciou.")
            If Linha.Contains("listening") Then Exit Do
        Loop
        Task.Run(Sub() Servidor.StandardOutput.ReadToEnd())
        ' The setting points at this port: set in the test's settings as Mono's ConfigurationManager keeps
        ' them once read (AppSettings hands out read-only copies).
        ConfigurationManager.AppSettings("DsConexaoXmlNFe").ToString()
        Dim Sistema As Object = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Lido As Configuration = Sistema.GetType().GetField("cfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Sistema)
        Lido.AppSettings.Settings("DsConexaoXmlNFe").Value = "Data Source=127.0.0.1," & Porta & ";Initial Catalog=xmlNFe;User ID=sa;Password=x;Pooling=false"
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlDeContingencia"))
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Danfe"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Servidor.Kill()
        Servidor.WaitForExit()
        Directory.Delete(Pasta, True)
    End Sub
End Class

''' <summary>
''' What 008 keeps in the xmlNFe database comes back out of it as PDFs, with no copy in the
''' contingency folder.
''' </summary>
Public Class XmlNFeTestes
    Implements IClassFixture(Of BancoXmlNFe)

    Private Shared Function Texto(ByVal Arquivo As String) As String
        Dim Leitor As New iTextSharp.text.pdf.PdfReader(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Arquivo)
        Return String.Concat(Enumerable.Range(1, Leitor.NumberOfPages).Select(Function(i) Text.Encoding.GetEncoding("ISO-8859-1").GetString(Leitor.GetPageContent(i))))
    End Function

    ''' <summary>
    ''' An authorised note saved in production (SalvarBancoHospedadoBriviLio: the Nfe row and the
    ''' contingency file) gives its DANFE from the Nfe row once the file is gone.
    ''' </summary>
    <Fact>
    Public Sub DanfeDaNotaGuardadaSoNoXmlNFe()
        Using Cert As New CertificadoDeTeste()
            Dim NF As NFCapa = DANFeTestes.NovaNFe()
            NF.NumeroNF = 321
            Dim Nota As New TNFe(NF, Cert.SerialNumber, 1, True)
            Dim Chave As String = Nota.infNFe.Id.Replace("NFe", "")
            Dim Protocolo As New TProtNFe With {.versao = "4.00", .infProt = New TProtNFeInfProt With {
                .tpAmb = "1", .chNFe = Chave, .dhRecbto = "2024-05-10T10:00:00-03:00", .nProt = "131240000054321",
                .digVal = Nota.Signature.SignedInfo.Reference.DigestValue, .cStat = "100", .xMotivo = "Autorizado o uso da NF-e"}}
            Call New TNfeProc(Nota, Protocolo).SalvarBancoHospedadoBriviLio(TipoAmbiente.Producao, 1)
            File.Delete(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Chave & ".xml")

            Call New PDF.DANFe().GetDANFe(Nothing, Chave, False)

            Dim Pdf As String = Texto(Chave & "-Nfe.pdf")
            Assert.Contains("131240000054321", Pdf)
            Assert.Contains("33000167000101", Pdf)
        End Using
    End Sub

    ''' <summary>
    ''' SEFAZ's reply to a correction letter, kept by TRetEnvEvento.SalvarCCeBanco (EventoNfe, NoTipo 2,
    ''' and a file), gives the letter's PDF from the database once the file is gone.
    ''' </summary>
    <Fact>
    Public Sub CartaDeCorrecaoDoEventoGuardadoNoXmlNFe()
        Dim Chave As String = "31240511222333000181550010000003201876543210"
        Dim Resposta As New TRetEnvEvento With {.versao = "1.00", .idLote = "1", .tpAmb = "1", .cStat = "128", .retEvento = New List(Of TRetEvento) From {
            New TRetEvento With {.versao = "1.00", .infEvento = New TRetEventoInfEvento With {.tpAmb = "1", .cStat = "135", .chNFe = Chave,
                .tpEvento = "110110", .nSeqEvento = "1", .dhRegEvento = "2024-05-11T09:30:00-03:00", .nProt = "131240000099999"}}}}
        Resposta.SalvarCCeBanco("11222333000181", "")
        File.Delete(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Chave & "CCe-ret.xml")

        Call New PDF.CartaDeCorrecao().GetDANFe(Chave, "11222333000181", "TRANSPORTADORA CLIENTE SA", 320, "ONDE SE LE PLACA ABC1234 LEIA-SE ABC1235")

        Assert.Contains("131240000099999", Texto(Chave & "-CCe.pdf"))
    End Sub

    ''' <summary>
    ''' Three items of 0.335 (ICMS 60, 20 with a base reduction and 70 with its base): each line keeps
    ''' its own base and no desonerated ICMS, and the totals are the sums of the lines (3 × 0.34).
    ''' </summary>
    <Fact>
    Public Sub TotaisDaNFeSaoASomaDasLinhas()
        Using Cert As New CertificadoDeTeste()
            Dim NF As NFCapa = DANFeTestes.NovaNFe()
            NF.NumeroNF = 322
            With NF.NFIten(0) : .qCom = 1D : .vUnCom = 0.335D : .vProd = 0.335D : End With
            NF.NFIten.Add(New NFIten With {.OrdemItem = 2, .cProd = "3", .cEAN = "SEM GTIN", .xProd = "ADITIVO", .NCM = "38111900", .CFOP = "5102", .uCom = "UN",
                .qCom = 1D, .vUnCom = 0.335D, .vProd = 0.335D, .indTot = TNFeInfNFeDetProdIndTot.Item1, .ICMSCodigo = 20, .ICMSCST = 20, .ICMSorig = 0,
                .ICMSpRedBC = 33.33D, .ICMSvBC = 0.22D, .ICMSpICMS = 18D, .ICMSvICMS = 0.04D, .PISCST = 4, .COFINSCST = 4, .IPIcEnq = 999, .IPICST = "53", .DsModeloNF = "55"})
            NF.NFIten.Add(New NFIten With {.OrdemItem = 3, .cProd = "4", .cEAN = "SEM GTIN", .xProd = "LUBRIFICANTE", .NCM = "27101932", .CFOP = "5403", .uCom = "UN",
                .qCom = 1D, .vUnCom = 0.335D, .vProd = 0.335D, .indTot = TNFeInfNFeDetProdIndTot.Item1, .ICMSCodigo = 70, .ICMSCST = 70, .ICMSorig = 0,
                .ICMSvBC = 0.3D, .ICMSpICMS = 18D, .ICMSvICMS = 0.05D, .ICMSvBCST = 0.4D, .ICMSpICMSST = 18D, .ICMSvICMSST = 0.02D,
                .PISCST = 4, .COFINSCST = 4, .IPIcEnq = 999, .IPICST = "53", .DsModeloNF = "55"})
            NF.Pagamento(0).vPag = 1.02D

            Dim Documento As XmlDocument = New TNFe(NF, Cert.SerialNumber, 1, True).GetXML()

            Assert.Equal({"0.34", "0.34", "0.34"}, Documento.GetElementsByTagName("prod").Cast(Of XmlElement).Select(Function(P) P("vProd").InnerText))
            Assert.Equal("1.02", Documento.GetElementsByTagName("ICMSTot")(0)("vProd").InnerText)
            Assert.Null(Documento.GetElementsByTagName("ICMS20")(0)("vICMSDeson"))
            Assert.Equal("0.30", Documento.GetElementsByTagName("ICMS70")(0)("vBC").InnerText)
            Assert.Equal("0.52", Documento.GetElementsByTagName("ICMSTot")(0)("vBC").InnerText)
        End Using
    End Sub

End Class
