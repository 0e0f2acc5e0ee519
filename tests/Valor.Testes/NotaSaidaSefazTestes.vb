Imports System.Configuration
Imports System.IO
Imports System.Xml.Linq
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

<Collection("Banco")>
Public Class NotaSaidaSefazTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' An NF-e and an NFC-e of the station's database (NotaSaidaSefaz.sql) as the program handles
    ''' them, with the company, parameters and certificate in Contexto: NotaSaidaBP.EnviarParaSefaz
    ''' builds, signs and sends both to the SEFAZ stand-in the settings point at and keeps the key and
    ''' protocol of its answers; the NF-e is consulted and corrected (CorrecaoNotaFiscalBP); the NFC-e
    ''' is replaced by an offline one, which is sent, and cancelled by substitution.
    ''' </summary>
    <Fact>
    Public Sub NFeENFCeDoBancoAutorizadasConsultadasCorrigidasECanceladas()
        Banco.Executar(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "NotaSaidaSefaz.sql")))
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Danfe"))
        Using Sefaz As New SefazDeTeste(New Uri(ConfigurationManager.AppSettings("wsNFeRecepcao")).Port), Cert As New CertificadoDeTeste()
            Dim Serie As String = Computador.ObterNumeroDoSerieHd("C")
            Banco.Executar("INSERT INTO Certificado (Cd_PessoaUsuaria, Ds_Certificado) VALUES (1, '" & Cert.SerialNumber & "')")
            Banco.Executar("INSERT INTO Computador (Cd_PessoaUsuaria, Nm_Computador, Ds_Serie, Ds_Certificado, No_VersaoTLS) VALUES (1, '" & My.Computer.Name & "', '" & Serie & "', '" & Cert.SerialNumber & "', 12)")
            Contexto.ObterParametroBO(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario())
            Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.ValorComercial, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria)
            Contexto.ObterCertificadoBO(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario(), BancoFixture.CdPessoaUsuaria, My.Computer.Name.ToUpper(), Serie.ToUpper())
            Dim BP As New NotaSaidaBP(Enumerador.ModuloSistema.NF2, BancoFixture.Usuario())

            Assert.True(BP.EnviarParaSefaz(New ArrayList From {New NotaFiscalVO(321, 103), New NotaFiscalVO(322, 104)}, 0))
            Dim NFe As NotaSaidaBO = Autorizada(BP.Obter(1, 103, 321))
            Autorizada(BP.Obter(1, 104, 322))
            Assert.Equal("100*Autorizado o uso da NF-e", BP.ConsultarStatusDaNFNoSefaz(New ArrayList From {New NotaFiscalVO(321, 103)}))

            Dim Correcoes As New CorrecaoNotaFiscalBP(Enumerador.ModuloSistema.NotaFiscalEletronica, BancoFixture.Usuario())
            Dim Correcao As CorrecaoNotaFiscalBO = Correcoes.Novo()
            With Correcao
                .CdPessoaUsuaria = 1 : .NoTipoNotaFiscal = 1 : .CdTipoNFSaida = 103 : .NoNotaSaida = 321 : .DsCorrecao = "Placa do veiculo transportador ABC1D23"
            End With
            Correcoes.Incluir(Correcao)
            Try
                Correcoes.EnviarParaSefaz(1, Correcao.CdCorrecaoNotaFiscal, "NotaDeSaida", 321)
            Catch ex As ComponentModel.Win32Exception
                ' Registered, kept and printed, the letter is then opened in the desktop's PDF
                ' viewer (Process.Start): Mono's shell execute opens no document on Linux.
            End Try
            Dim Protocolo As String = Correcoes.Consultar(Correcao.CdCorrecaoNotaFiscal, CdPessoaUsuaria:=1)(0).DsProtocolo
            Dim Resposta As String = File.ReadAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & NFe.DsChaveNfe & "CCe-ret.xml")
            Assert.Contains("<cStat>135</cStat><xMotivo>Evento registrado e vinculado a NF-e</xMotivo><chNFe>" & NFe.DsChaveNfe & "</chNFe><tpEvento>110110</tpEvento>", Resposta)
            Assert.Contains("<nProt>" & Protocolo & "</nProt>", Resposta)

            Dim Nova As Integer = BP.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(1, 104, 322)
            Assert.True(BP.EnviarParaSefaz(New ArrayList From {New NotaFiscalVO(Nova, 104)}, 0))
            Dim Substituta As NotaSaidaBO = Autorizada(BP.Obter(1, 104, Nova))
            Assert.True(BP.CancelarNotaPorSubstituicao())
            Dim Cancelada As NotaSaidaBO = BP.Obter(1, 104, 322)
            Assert.Equal({CInt(Enumerador.StatusNFE.StatusNfeCancelada), Substituta.DsChaveNfe}, {Cancelada.NoStatusNFe, Cancelada.DsChaveDaNotaSubstituta})
            Assert.Matches("^[0-9]{15}$", Cancelada.DsProtocoloCancelamento)
            Assert.StartsWith("101*", BP.ConsultarStatusDaNFNoSefaz(New ArrayList From {New NotaFiscalVO(322, 104)}))
        End Using
    End Sub

    ''' <summary>
    ''' The note is authorised and keeps the stand-in's protocol with its XML: the protocol answers
    ''' the key, the signature's digest and the environment of the note it was sent.
    ''' </summary>
    Private Shared Function Autorizada(ByVal Nota As NotaSaidaBO) As NotaSaidaBO
        Dim Xml As XElement = XElement.Parse(Text.Encoding.UTF8.GetString(Nota.DsXML))
        Dim Ns As XNamespace = "http://www.portalfiscal.inf.br/nfe"
        Dim Ds As XNamespace = "http://www.w3.org/2000/09/xmldsig#"
        Dim Prot As XElement = Xml.Element(Ns + "protNFe").Element(Ns + "infProt")
        Assert.Equal(CInt(Enumerador.StatusNFE.Autorizado), Nota.NoStatusNFe)
        Assert.Equal({"100", Nota.DsChaveNfe, Nota.DsProtocoloNfe, Xml.Descendants(Ds + "DigestValue").First().Value, Xml.Descendants(Ns + "tpAmb").First().Value},
                     {Prot.Element(Ns + "cStat").Value, Prot.Element(Ns + "chNFe").Value, Prot.Element(Ns + "nProt").Value, Prot.Element(Ns + "digVal").Value, Prot.Element(Ns + "tpAmb").Value})
        Assert.Equal("NFe" & Nota.DsChaveNfe, Xml.Descendants(Ns + "infNFe").First().Attribute("Id").Value)
        Return Nota
    End Function

End Class
