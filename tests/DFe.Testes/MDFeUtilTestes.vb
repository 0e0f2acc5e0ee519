' Drives one MDF-e through MDFeUtil against the local SefazDeTeste service. The steps are send,
' receipt query, driver inclusion, query of open manifests, closing, and a cancellation that is
' refused. MDFeConfiguracao.UrlWebService is a shared setting, and the test points it at the
' service's address before any call. MontarMDFe builds the manifest; the certificate comes from
' the openssl command line through CriarCertificado and Executar. From the receipt on, the key and
' protocol feed each later step, and the process XML built from them is the input for the driver,
' closing and cancellation calls.
Imports System.IO
Imports BriviLio.Valor.DFe
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports MDFe.Utils.Configuracoes
Imports Xunit

Public Class MDFeUtilTestes

    Private Const ChaveNFe As String = "35240512345678000195550010000004561000004567"

    ''' <summary>
    ''' The MDF-e cycle as MDFeBO runs it, against the SEFAZ stand-in: the manifest signed and checked
    ''' against the schema the project ships (ArquivosComuns\XSDMDFe), its receipt, the protocol (its
    ''' key), the process XML MDFeBO keeps, a driver included, the open manifests of the issuer, the
    ''' closing, which reads the protocol from that XML, and a cancellation the closed manifest refuses.
    ''' </summary>
    <Fact>
    Public Sub ManifestoAutorizadoComCondutorEncerrado()
        Using sefaz As New SefazDeTeste()
            ' "senha" matches the password CriarCertificado gives the PFX, and 35 matches the CUF
            ' set in MontarMDFe.
            Dim mdfeUtil As New MDFeUtil("senha", CriarCertificado(), "", TipoAmbiente.Homologacao, 35, True)
            MDFeConfiguracao.UrlWebService = sefaz.Url & "mdfe/"
            Dim objNota = MontarMDFe()

            Dim retorno = mdfeUtil.Enviar(objNota)
            Assert.Equal(103, retorno.CStat)
            ' MDFeBO cuts the access key from the exchange after "Id=".
            Dim chave As String = retorno.RetornoCompleto.Substring(retorno.RetornoCompleto.IndexOf("Id=") + 8, 44)
            Assert.Equal("MDFe" & chave, objNota.InfMDFe.Id)

            ' The receipt number comes from the send response.
            Dim recibo = mdfeUtil.ConsultaPorRecibo(retorno.InfRec.NRec)
            Assert.Equal(104, recibo.CStat)
            Assert.Equal({"100", chave}, {recibo.ProtMDFe.InfProt.CStat.ToString(), recibo.ProtMDFe.InfProt.ChMDFe})
            ' The manifest and its authorization protocol are joined into the process XML that the
            ' event calls below take as input.
            Dim proc As New MDFe.Classes.Retorno.MDFeProcMDFe With {.MDFe = objNota, .ProtMDFe = recibo.ProtMDFe}
            Dim xmlProc As String = FuncoesXml.ClasseParaXmlString(proc)

            Dim condutor = mdfeUtil.IncluirCondutor(xmlProc, "MARIA MOTORISTA", "52998224725")
            Assert.Equal({"135", "110114"}, {condutor.InfEvento.CStat.ToString(), condutor.InfEvento.TpEvento})

            ' This CNPJ is the issuer's CNPJ set in MontarMDFe.
            Dim abertos = mdfeUtil.ConsultaNaoEncerrados("12345678000195")
            Assert.Equal(111, abertos.CStat)
            ' The open manifest with this key carries the same protocol number as its
            ' authorization.
            Assert.Equal(recibo.ProtMDFe.InfProt.NProt, abertos.InfMDFe.Single(Function(m) m.ChMDFe = chave).NProt)

            Dim encerrado = mdfeUtil.Encerrar(xmlProc)
            Assert.Equal({"135", "110112", chave}, {encerrado.InfEvento.CStat.ToString(), encerrado.InfEvento.TpEvento, encerrado.InfEvento.ChMDFe})
            ' The status of the open-manifests query changes from 111 to 112 once this manifest is
            ' closed.
            Assert.Equal(112, mdfeUtil.ConsultaNaoEncerrados("12345678000195").CStat)
            Assert.Equal(609, mdfeUtil.Cancelar(xmlProc, "Viagem cancelada pelo contratante").InfEvento.CStat)
        End Using
    End Sub

    ''' <summary>The manifest as MDFeBO._enviarParaSefaz fills it (road modal, one NF-e).</summary>
    Private Shared Function MontarMDFe() As MDFe.Classes.Informacoes.MDFe
        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        With objNota
            .InfMDFe.Ide.CUF = 35
            .InfMDFe.Ide.TpAmb = TipoAmbiente.Homologacao
            .InfMDFe.Ide.TpEmit = 2
            .InfMDFe.Ide.Mod = ModeloDocumento.MDFe
            .InfMDFe.Ide.Serie = 0
            .InfMDFe.Ide.NMDF = 123
            .InfMDFe.Ide.CMDF = 123
            .InfMDFe.Ide.Modal = 1
            ' A fixed emission time keeps the manifest the same on every run.
            .InfMDFe.Ide.DhEmi = New Date(2024, 5, 10, 8, 0, 0)
            .InfMDFe.Ide.TpEmis = 1
            .InfMDFe.Ide.ProcEmi = MDFe.Classes.Flags.MDFeIdentificacaoProcessoEmissao.EmissaoComAplicativoContribuinte
            .InfMDFe.Ide.VerProc = "1.0.0"
            .InfMDFe.Ide.UFIni = 35
            .InfMDFe.Ide.UFFim = 31
            .InfMDFe.Ide.InfMunCarrega.Add(New MDFe.Classes.Informacoes.MDFeInfMunCarrega With {.CMunCarrega = 3550308, .XMunCarrega = "SAO PAULO"})

            .InfMDFe.Emit.CNPJ = "12345678000195"
            .InfMDFe.Emit.IE = "111111111111"
            .InfMDFe.Emit.XNome = "POSTO TESTE LTDA"
            .InfMDFe.Emit.XFant = "POSTO TESTE"
            .InfMDFe.Emit.EnderEmit.XLgr = "RUA UM"
            .InfMDFe.Emit.EnderEmit.Nro = "10"
            .InfMDFe.Emit.EnderEmit.XBairro = "CENTRO"
            .InfMDFe.Emit.EnderEmit.CMun = 3550308
            .InfMDFe.Emit.EnderEmit.XMun = "SAO PAULO"
            .InfMDFe.Emit.EnderEmit.UF = 35
            .InfMDFe.Emit.EnderEmit.CEP = "01001000"

            Dim infRodo As New MDFe.Classes.Informacoes.MDFeRodo()
            ' The manifest starts with one driver on the traction vehicle; IncluirCondutor later
            ' adds another through an event.
            infRodo.VeicTracao = New MDFe.Classes.Informacoes.MDFeVeicTracao With {
                .CInt = 7, .Placa = "ABC1D23", .RENAVAM = "12345678901", .Tara = 9000, .UF = 35, .TpRod = 1, .TpCar = 2,
                .Condutor = New List(Of MDFe.Classes.Informacoes.MDFeCondutor) From {
                    New MDFe.Classes.Informacoes.MDFeCondutor With {.CPF = "11144477735", .XNome = "JOSE MOTORISTA"}}
            }
            .InfMDFe.InfModal = New MDFe.Classes.Informacoes.MDFeInfModal With {
                .VersaoModal = MDFe.Classes.Flags.MDFeVersaoModal.Versao300,
                .Modal = infRodo
            }

            ' One unloading town holding the one NF-e key, which matches Tot.QNFe = 1.
            .InfMDFe.InfDoc = New MDFe.Classes.Informacoes.MDFeInfDoc
            .InfMDFe.InfDoc.InfMunDescarga = New List(Of MDFe.Classes.Informacoes.MDFeInfMunDescarga)
            Dim infMunDescarga As New MDFe.Classes.Informacoes.MDFeInfMunDescarga With {.CMunDescarga = 3106200, .XMunDescarga = "BELO HORIZONTE"}
            infMunDescarga.InfNFe = New List(Of MDFe.Classes.Informacoes.MDFeInfNFe)
            infMunDescarga.InfNFe.Add(New MDFe.Classes.Informacoes.MDFeInfNFe() With {.ChNFe = ChaveNFe})
            .InfMDFe.InfDoc.InfMunDescarga.Add(infMunDescarga)

            .InfMDFe.Seg = New List(Of MDFe.Classes.Informacoes.MDFeSeg)
            .InfMDFe.prodPred = New MDFe.Classes.Informacoes.prodPred With {.tpCarga = 5, .xProd = "OLEO DIESEL S10", .cEAN = "SEM GTIN", .NCM = "27101921"}
            .InfMDFe.Tot.QNFe = 1
            .InfMDFe.Tot.vCarga = 15000.5D
            .InfMDFe.Tot.QCarga = 12.5D
            ' "2".PadLeft(2, "0"c) gives "02", and CInt turns that into 2.
            .InfMDFe.Tot.CUnid = CInt("2".PadLeft(2, "0"c))
            .InfMDFe.infRespTec = New MDFe.Classes.Informacoes.infRespTec() With {
                .CNPJ = "00000000000000", .email = "suporte@empresa.example", .fone = "0000000000", .xContato = "RESPONSAVEL TECNICO"}
        End With
        Return objNota
    End Function

    ''' <summary>A throwaway self-signed certificate (PFX, password "senha") made with openssl.</summary>
    Private Shared Function CriarCertificado() As String
        ' The folder and file names are fixed, so each run overwrites the previous run's files.
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "DFe.Testes")
        Directory.CreateDirectory(pasta)
        Dim chave = Path.Combine(pasta, "chave.pem")
        Dim certificado = Path.Combine(pasta, "certificado.pem")
        Dim pfx = Path.Combine(pasta, "certificado.pfx")
        Executar("req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=Teste -keyout """ & chave & """ -out """ & certificado & """")
        ' SHA1/3DES are chosen here for the certificate, the key and the MAC, and the PFX password
        ' is the "senha" that MDFeUtil receives.
        Executar("pkcs12 -export -in """ & certificado & """ -inkey """ & chave & """ -out """ & pfx & """ -passout pass:senha" &
                 " -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
        Return pfx
    End Function

    Private Shared Sub Executar(ByVal Argumentos As String)
        Using processo = Process.Start(New ProcessStartInfo("openssl", Argumentos) With {.UseShellExecute = False, .RedirectStandardError = True})
            ' Standard error is read to its end before WaitForExit, so a full pipe cannot block
            ' the child. A nonzero exit code fails the test.
            processo.StandardError.ReadToEnd()
            processo.WaitForExit()
            Assert.Equal(0, processo.ExitCode)
        End Using
    End Sub

End Class
