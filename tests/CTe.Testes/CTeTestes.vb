' End-to-end tests of the CT-e code, run with xUnit. The constructor makes a throwaway certificate
' in a per-instance temp folder, and Dispose deletes that folder. Conhecimento supplies one fixed
' set of shipment data, and Texto reads values out of the generated XML. The tests build, sign,
' send and print documents through TCTe, TEnviCTe, TEvento, TInutCTe and the PDF classes. The
' SEFAZ calls reach a local test service on the port of the wsCteRecepcao setting, and the DACTE
' test starts its own SQL Server process through IniciarSqlServer.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorCTe
Imports BriviLio.ValorCTe.Model
Imports BriviLio.ValorCTe.XML
Imports Xunit

Public Class CTeTestes
    Implements IDisposable

    ''' <summary>
    ''' Namespace of every CT-e element; Texto binds it to the prefix "c" because an XPath without a
    ''' prefix cannot match elements in a default namespace.
    ''' </summary>
    Private Const NS As String = "http://www.portalfiscal.inf.br/cte"
    ''' <summary>
    ''' A new GUID per instance gives each test its own folder, since xUnit creates a fresh instance
    ''' of the class for every test.
    ''' </summary>
    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "cte-testes-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Read by the tests that sign from a file (EmProducaoLevaOsNomesReais,
    ''' DacteDoCTeGravadoNoBanco), always with the password "senha" set below.
    ''' </summary>
    Private ReadOnly ArquivoPfx As String = Path.Combine(Pasta, "certificado.pfx")

    ''' <summary>
    ''' A throwaway self-signed certificate (openssl), in a PFX that Mono reads (SHA1/3DES).
    ''' </summary>
    Public Sub New()
        ' The folder must exist before openssl runs, because Executar uses it as the working
        ' directory, so the relative file names land here.
        Directory.CreateDirectory(Pasta)
        ' -nodes leaves chave.pem unencrypted so the next step can read it without a passphrase;
        ' the certificate is valid for two days.
        Executar("req -x509 -newkey rsa:2048 -nodes -keyout chave.pem -out cert.pem -days 2 -subj /CN=Transportadora")
        ' Must run after the first command, since it packs cert.pem and chave.pem into the PFX.
        Executar("pkcs12 -export -in cert.pem -inkey chave.pem -out certificado.pfx -passout pass:senha -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
    End Sub

    ''' <summary>
    ''' Runs openssl from the PATH inside Pasta; its exit code is not checked.
    ''' </summary>
    Private Sub Executar(ByVal Argumentos As String)
        Dim info As New ProcessStartInfo("openssl", Argumentos) With {.WorkingDirectory = Pasta, .UseShellExecute = False, .RedirectStandardError = True}
        Using p As Process = Process.Start(info)
            ' stderr is drained before WaitForExit, so a full pipe buffer cannot block openssl
            ' while the test waits for it.
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' The recursive delete removes the certificate files and, in the DACTE test, the database file
    ''' banco.db.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Pasta, True)
    End Sub

    ''' <summary>
    ''' The ICMS figures agree with each other: 1500 at 12% gives 180. Only the first test changes a
    ''' field (NumeroCTe) after the call.
    ''' </summary>
    Private Shared Function Conhecimento(ByVal Ambiente As TipoAmbiente) As DadosConhecimento
        Dim d As New DadosConhecimento With {
            .TAmb = Ambiente, .CFOP = 5353, .NaturezaOperacao = "Prestação de serviço de transporte", .Serie = "1", .NumeroCTe = 123, .cCT = 12345678,
            .DataHoraEmissao = New Date(2024, 5, 10, 14, 30, 0), .TipoEmissao = TCTeInfCteIdeTpEmis.Normal,
            .CodigoMunicipioEmissao = "3106200", .DescricaoMunicipioEmissao = "Belo Horizonte",
            .CodigoMunicipioInicio = "3106200", .DescricaoMunicioInicio = "Belo Horizonte", .UFInicio = "MG",
            .CodigoMunicipioFim = "3550308", .DescricaoMunicioFim = "São Paulo", .UFFim = "SP",
            .Tomador = TCTeInfCteIdeToma3Toma.Destinatario, .Situacao_Tributaria = "00",
            .CNPJEmitente = "11.222.333/0001-81", .IEEmitente = "0012345670011", .RazaoSocialEmitente = "Transportes Teste Ltda",
            .LogradouroEmitente = "Rua A", .LogradouroNumeroEmitente = "10", .BairroEmitente = "Centro", .CodigoMunicipioEmitente = "3106200",
            .DescricaoMunicioEmitente = "Belo Horizonte", .CEPEmitente = "30110000", .UFEmitente = "MG",
            .CNPJCPFRemetente = "12345678909", .RazaoSocialRemetente = "Fulano de Tal", .LogradouroRemetente = "Rua B", .LogradouroNumeroRemetente = "20",
            .BairroRemetente = "Savassi", .CodigoMunicipioRemetente = "3106200", .DescricaoMunicioRemetente = "Belo Horizonte", .UFRemetente = "MG",
            .CNPJCPFDestinatario = "44.555.666/0001-72", .IEDestinatario = "123456789", .RazaoSocialDestinatario = "Distribuidora Destino SA",
            .LogradouroDestinatario = "Av. C", .LogradouroNumeroDestinatario = "30", .BairroDestinatario = "Lapa", .CodigoMunicipioDestinatario = "3550308",
            .DescricaoMunicioDestinatario = "São Paulo", .UFDestinatario = "SP",
            .ValorTotal = 1500D, .ValorRecebido = 1500D, .DescricaoServicos = "Frete peso", .ValorServico = 1500D,
            .PercentualDaAliquota = 12D, .BaseCalcIcms = 1500D, .ValorICMS = 180D,
            .ValorCarga = 25000.5D, .ProdutoPredominante = "Oleo diesel", .TipoMedida = "PESO BRUTO", .PesoCarga = 1200.5D,
            .UnidadeMedida = TCTeInfCteInfCTeNormInfCargaInfQCUnid.LITROS, .TipoMedida2 = "VOLUME", .QuantidadeCarga = 1500,
            .ChavesAcessoNFe = New List(Of String) From {"31240511222333000181550010000004561123456780"},
            .RNTC = "12345678", .DataPrevisaoEntrega = "15/05/2024"}
        Return d
    End Function

    ''' <summary>
    ''' If the path matches nothing, SelectSingleNode returns Nothing and reading InnerText throws,
    ''' so a missing element fails the test.
    ''' </summary>
    Private Shared Function Texto(ByVal Documento As XmlDocument, ByVal Caminho As String) As String
        Dim prefixos As New XmlNamespaceManager(Documento.NameTable)
        prefixos.AddNamespace("c", NS)
        Return Documento.SelectSingleNode(Caminho, prefixos).InnerText
    End Function

    ''' <summary>
    ''' The CT-e cycle as CTeBO and CorrecaoCteBP run it, against the SEFAZ stand-in the settings point
    ''' at (App.config): the signed batch gets a receipt, the receipt the protocol (its key and the
    ''' signature's digest), then situation, correction letter, cancellation and voiding of the next
    ''' number (its Id with the year: 43 characters). The same number again is refused (241).
    ''' </summary>
    <Fact>
    Public Sub CTeAutorizadoConsultadoCorrigidoCanceladoEInutilizado()
        ' The test service listens on the port taken from the wsCteRecepcao URI, so the clients'
        ' configured addresses reach it; both objects are disposed at the end of the Using.
        Using sefaz As New SefazDeTeste(New Uri(System.Configuration.ConfigurationManager.AppSettings("wsCteRecepcao")).Port), cert As New CertificadoDeTeste()
            Dim dados As DadosConhecimento = Conhecimento(TipoAmbiente.Homologacao)
            ' Random.Next excludes its upper bound, so the number falls between 1000 and 899999.
            dados.NumeroCTe = New Random().Next(1000, 900000)
            Dim xmlCT As New TCTe(TipoUF.MG, dados, cert.SerialNumber, "", "")
            ' The access key is the infCte Id with its "CTe" prefix removed.
            Dim chave As String = xmlCT.infCte.Id.Replace("CTe", "")
            Dim enviCT As New TEnviCTe("123", TipoUF.MG, TipoAmbiente.Homologacao, cert.SerialNumber, "", "")
            Assert.True(enviCT.AddCTE(xmlCT))

            Dim recibo As TRetEnviCTe = enviCT.Enviar(False)
            Assert.Equal("103", recibo.cStat)
            ' The receipt number from the batch reply drives the receipt query.
            Dim lote As TRetConsReciCTe = New TConsReciCTe(recibo.infRec.nRec, TipoUF.MG, TipoAmbiente.Homologacao, cert.SerialNumber, "", "").Enviar(False)
            Assert.Equal("104", lote.cStat)
            Dim prot As TProtCTe = lote.protCTe(0)
            Assert.Equal({"100", chave}, {prot.infProt.cStat, prot.infProt.chCTe})
            ' The protocol must carry the DigestValue of the CT-e's own signature, which ties it
            ' to exactly what was signed.
            Assert.Equal(xmlCT.Signature.SignedInfo.Reference.DigestValue, prot.infProt.digVal)

            ' The situation query is made by key alone; its protocol number must match the one
            ' from the batch.
            Dim situacao As TRetConsSitCTe = New TConsSitCTe(chave, TipoUF.MG, TipoAmbiente.Homologacao, cert.SerialNumber, "", "").Consultar(False)
            Assert.Equal({"100", prot.infProt.nProt}, {situacao.cStat, situacao.protCTe.infProt.nProt})

            Dim correcoes As New List(Of evCCeCTeInfCorrecao) From {New evCCeCTeInfCorrecao With {.grupoAlterado = "rem", .campoAlterado = "nro", .valorAlterado = "170", .nroItemAlterado = "1"}}
            ' Changes field nro of group rem to 170. The answer must name the same key and event
            ' type 110110.
            Dim carta As TRetEvento = New TEvento("11222333000181", chave, correcoes, TAmb.Item2, 1, cert.SerialNumber).Enviar(False, cert.SerialNumber)
            Assert.Equal({"135", chave, "110110"}, {carta.infEvento.cStat, carta.infEvento.chCTe, carta.infEvento.tpEvento})

            ' Cancellation takes the whole cteProc, the CT-e together with its protocol, instead
            ' of just the key.
            Dim proc As New cteProc With {.versao = "3.00", .CTe = xmlCT, .protCTe = prot}
            Dim cancelado As TRetEvento = New TEvento("11222333000181", proc, "Prestacao de servico nao realizada", 31, cert.SerialNumber).Enviar(False, cert.SerialNumber)
            Assert.Equal({"135", "110111"}, {cancelado.infEvento.cStat, cancelado.infEvento.tpEvento})
            ' After cancellation, querying the same key returns 101 instead of 100.
            Assert.Equal("101", New TConsSitCTe(chave, TipoUF.MG, TipoAmbiente.Homologacao, cert.SerialNumber, "", "").Consultar(False).cStat)

            ' Both ends of the range are NumeroCTe + 1, so exactly one unused number is voided.
            Dim inutilizacao As New TInutCTe(TipoUF.MG, "11222333000181", 1, TipoAmbiente.Homologacao, cert.SerialNumber, dados.NumeroCTe + 1, dados.NumeroCTe + 1, "Numeracao pulada por falha do sistema")
            Assert.Equal(43, inutilizacao.infInut.Id.Length)
            Assert.Equal("102", inutilizacao.Enviar(TipoUF.MG, TipoAmbiente.Homologacao, False, cert.SerialNumber).infInut.cStat)
            ' This second voiding targets the authorized number itself, NumeroCTe rather than the
            ' +1, and must come back 241.
            Assert.Equal("241", New TInutCTe(TipoUF.MG, "11222333000181", 1, TipoAmbiente.Homologacao, cert.SerialNumber, dados.NumeroCTe, dados.NumeroCTe, "Numeracao usada por engano no sistema").Enviar(TipoUF.MG, TipoAmbiente.Homologacao, False, cert.SerialNumber).infInut.cStat)
        End Using
    End Sub

    ''' <summary>
    ''' In production the real names go out and the QR code says tpAmb=1.
    ''' </summary>
    <Fact>
    Public Sub EmProducaoLevaOsNomesReais()
        ' Signs from ArquivoPfx with an empty serial, so no SEFAZ call is involved; only GetXML is
        ' inspected.
        Dim doc As XmlDocument = New TCTe(TipoUF.MG, Conhecimento(TipoAmbiente.Producao), "", ArquivoPfx, "senha").GetXML()

        Assert.Equal("1", Texto(doc, "//c:ide/c:tpAmb"))
        Assert.Equal("Distribuidora Destino SA", Texto(doc, "//c:dest/c:xNome"))
        Assert.EndsWith("&tpAmb=1", Texto(doc, "//c:infCTeSupl/c:qrCodCTe"))
    End Sub

    ''' <summary>
    ''' Access key: cUF, AAMM, CNPJ, model 57, series, number, emission type, cCT and the module-11
    ''' digit (worked out by hand for these values).
    ''' </summary>
    <Fact>
    Public Sub ChaveDeAcessoComDigitoEContingencia()
        Dim emissao As New Date(2024, 5, 10)
        ' Read in parts, the key is 31 | 2405 | 11222333000181 | 57 | 001 | 000000123 | 1 (Normal)
        ' | 12345678 | 3, where the final 3 is the module-11 digit.
        Assert.Equal("31240511222333000181570010000001231123456783", Util.GetChaveAcesso(31, emissao, "11222333000181", "1", "123", TCTeInfCteIdeTpEmis.Normal, 12345678))
        ' SVCSP changes the emission-type digit from 1 to 8, and that change moves the check digit
        ' from 3 to 0.
        Assert.Equal("31240511222333000181570010000001238123456780", Util.GetChaveAcesso(31, emissao, "11222333000181", "1", "123", TCTeInfCteIdeTpEmis.SVCSP, 12345678))
    End Sub

    ''' <summary>
    ''' The correction letter (DaCCe) is printed from the sent event and SEFAZ's answer; by the key, as
    ''' CorrecaoCteBO prints it, from the answer kept in XmlCteDeContigencia with the key's series (3).
    ''' </summary>
    <Fact>
    Public Sub CartaDeCorrecaoEmPdf()
        Dim correcoes As New List(Of evCCeCTeInfCorrecao) From {New evCCeCTeInfCorrecao With {.grupoAlterado = "rem", .campoAlterado = "nro", .valorAlterado = "170", .nroItemAlterado = "1"}}
        ' Only the fields the PDF uses are filled in: the CNPJ and the correction items as the
        ' event's Any element.
        Dim envio As New TEvento With {.infEvento = New TEventoInfEvento With {.CNPJ = "11222333000181",
            .detEvento = New TEventoInfEventoDetEvento With {.Any = New evCCeCTe(correcoes).GetXML().DocumentElement}}}
        Dim retorno As New TRetEvento With {.infEvento = New TRetEventoInfEvento With {.cStat = "135", .nProt = "131240000000001",
            .dhRegEvento = "2024-05-11T10:00:00-03:00", .chCTe = "31240511222333000181570010000001231123456783"}}

        Dim pdf As Byte() = New PDF.CartaDeCorrecao().GetCCe(envio, retorno, "Distribuidora Destino SA", 123, 1, New Date(2024, 5, 10))

        ' PdfReader parses the returned bytes, so a malformed PDF fails here; the page count must
        ' be one.
        Assert.Equal(1, New iTextSharp.text.pdf.PdfReader(pdf).NumberOfPages)

        ' Same key with series 003 instead of 001; the assertion at the end expects that series to
        ' be printed as "SERIE 3".
        Dim chave As String = "31240511222333000181570030000001231123456786"
        retorno.infEvento.chCTe = chave
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlCteDeContigencia"))
        ' Written under the name <key>CCe-ret.xml in XmlCteDeContigencia, the answer file that
        ' GetDacte reads by key.
        Call New TProcEvento With {.versao = "3.00", .eventoCTe = envio, .retEventoCTe = retorno}.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & chave & "CCe-ret.xml")
        Dim carta As Byte() = New PDF.CartaDeCorrecao().GetDacte(chave, "11222333000181", "Distribuidora Destino SA", 123, New Date(2024, 5, 10))
        ' The page content stream is decoded as ASCII, enough to find the plain-text series line.
        Assert.Contains(" SERIE 3 DE ", Text.Encoding.ASCII.GetString(New iTextSharp.text.pdf.PdfReader(carta).GetPageContent(1)))
    End Sub

    ''' <summary>
    ''' The DACTE as CTeBO._imprimirDanfe gets it: the authorized cteProc is kept in CTe.Ds_XML by
    ''' SalvarBancoLocal (here on the SQL Server stand-in) and printed by its key to Dacte\&lt;key&gt;-Cte.pdf.
    ''' Saving makes the missing contingency folder, and the hosted copy (SalvarBancoHospedadoBriviLio,
    ''' xmlNFe on the same stand-in) is found by the bare key.
    ''' </summary>
    <Fact>
    Public Sub DacteDoCTeGravadoNoBanco()
        Dim xmlCT As New TCTe(TipoUF.MG, Conhecimento(TipoAmbiente.Homologacao), "", ArquivoPfx, "senha")
        Dim chave As String = xmlCT.infCte.Id.Replace("CTe", "")
        Dim proc As New cteProc With {.versao = "3.00", .CTe = xmlCT, .protCTe = New TProtCTe With {.versao = "3.00", .infProt = New TProtCTeInfProt With {
            .tpAmb = TAmb.Item2, .chCTe = chave, .dhRecbto = "2024-05-10T14:30:10-03:00", .nProt = "131240000000123", .cStat = "100", .xMotivo = "Autorizado o uso do CT-e"}}}
        ' Removing the folder first means the assertion after SalvarBancoLocal proves that saving
        ' creates it.
        If Directory.Exists(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlCteDeContigencia")) Then Directory.Delete(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "XmlCteDeContigencia"), True)

        Dim porta As Integer
        ' IniciarSqlServer fills porta through ByRef before the connection string below uses it.
        Using servidor As Process = IniciarSqlServer(porta)
            Try
                ' Pooling is off, so disposing the connection closes it before the server process
                ' is killed.
                Using cnn As New SqlClient.SqlConnection("Data Source=127.0.0.1," & porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
                    cnn.Open()
                    ' Puts a CTe row with this key and number 123 in place, matching the number
                    ' later passed to SalvarBancoLocal.
                    Dim cmd As New SqlClient.SqlCommand("INSERT INTO CTe (Cd_PessoaEmitente, Cd_PessoaUsuaria, Cd_TipoCTe, No_CTe, Ds_ChaveCTe) VALUES (1, 1, 1, 123, @Ds_ChaveCTe)", cnn)
                    cmd.Parameters.AddWithValue("@Ds_ChaveCTe", chave)
                    cmd.ExecuteNonQuery()
                    proc.SalvarBancoLocal(cnn, 1, 123)
                    ' Besides the database, SalvarBancoLocal leaves <key>.xml in the contingency
                    ' folder.
                    Assert.True(File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & chave & ".xml"))
                    proc.SalvarBancoHospedadoBriviLio()
                    ' Only the database copies are left to print from.
                    File.Delete(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & chave & ".xml")
                    ' The shared Salvar looks the document up by the bare key in the xmlNFe
                    ' database and writes it to the file.
                    cteProc.Salvar(chave, Path.Combine(Pasta, "hospedado.xml"))
                    Assert.Contains(chave, File.ReadAllText(Path.Combine(Pasta, "hospedado.xml")))

                    ' The local file has just been deleted, so the DACTE must be built from the
                    ' database copy.
                    Call New PDF.DACTE().GetDACTe(cnn, chave)
                End Using
            Finally
                ' Killing the process in Finally stops the server even when an assertion inside
                ' fails.
                servidor.Kill()
            End Try
        End Using

        ' GetDACTe writes its output here; the test reads this path rather than a return value.
        Dim arquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & chave & "-Cte.pdf"
        Dim conteudo As String = Text.Encoding.ASCII.GetString(New iTextSharp.text.pdf.PdfReader(arquivo).GetPageContent(1))
        ' The file is deleted before the assertions, so a failure does not leave it behind for the
        ' next run.
        File.Delete(arquivo)
        Assert.Contains(chave, conteudo)
        Assert.Contains("131240000000123", conteudo)
        ' 1500 printed in pt-BR format, with a dot for thousands and a comma for decimals.
        Assert.Contains("1.500,00", conteudo)
    End Sub

    ''' <summary>
    ''' Starts stubs/SqlServerStandIn on a free loopback port with the schema and the xmlNFe database
    ''' loaded, in this test's folder, and points the setting DsConexaoXmlNFe at it (set in the test's
    ''' settings as Mono's ConfigurationManager keeps them once read, as NFe.Testes' BancoXmlNFe does).
    ''' </summary>
    Private Function IniciarSqlServer(ByRef Porta As Integer) As Process
        ' Climbs from the test binaries to the folder holding BriviLio.sln, the root that the
        ' relative paths in the arguments assume.
        Dim raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(raiz.FullName, "BriviLio.sln"))
            raiz = raiz.Parent
        Loop
        ' Binding to port 0 lets the OS choose a free port. The listener is stopped at once so the
        ' server process can bind that port.
        Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Porta = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
        ' --fresh with a database file in Pasta starts each run empty. The two --load scripts
        ' create the BriviLio schema and the xmlNFe database.
        Dim argumentos As String = String.Format("stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll --port {0} --fresh --db ""{1}"" --load 002_BriviLioValor/sql/BriviLio.sql --load 002_BriviLioValor/sql/xmlNFe.sql", Porta, Path.Combine(Pasta, "banco.db"))
        Dim servidor As Process = Process.Start(New ProcessStartInfo("dotnet", argumentos) With {.WorkingDirectory = raiz.FullName, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Waits until the server prints "listening". If its output ends first, ReadLine returns
        ' Nothing and the test fails with a clear message.
        Do
            Dim linha As String = servidor.StandardOutput.ReadLine()
            If linha Is Nothing Then Throw New Exception("O SQL Server de teste não iniciou")
            If linha.Contains("listening") Then Exit Do
        Loop
        ' The result is discarded; the read only forces the settings to load so that the cached
        ' Configuration exists before it is edited.
        System.Configuration.ConfigurationManager.AppSettings("DsConexaoXmlNFe").ToString()
        ' Reaches the private fields configSystem and cfg of Mono's implementation; the override
        ' depends on those exact field names.
        Dim sistema As Object = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim lido As System.Configuration.Configuration = sistema.GetType().GetField("cfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(sistema)
        ' Only the cached copy changes; the config file on disk is left as it was.
        lido.AppSettings.Settings("DsConexaoXmlNFe").Value = "Data Source=127.0.0.1," & Porta & ";Initial Catalog=xmlNFe;User ID=sa;Password=x;Pooling=false"
        Return servidor
    End Function

End Class
