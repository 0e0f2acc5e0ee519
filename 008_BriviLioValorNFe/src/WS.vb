' Builds ready-to-use SOAP clients for the electronic invoice web services, with one Shared
' factory per service. Each factory resolves the endpoint address through GetURL and wraps it in
' the custom binding from BindingPadrao, which is SOAP 1.2 text over HTTPS with a client
' certificate, or plain HTTP for http addresses. It then attaches the certificate found by serial
' number and returns the client unopened. Some factories also fill a caller's message header, set
' the process-wide TLS version or add a message inspector. GetURL first takes an address from the
' application settings, otherwise picks a hard-coded one by state, environment, contingency mode,
' service and NFC-e flag, and throws NotImplementedException for combinations it does not map.
Imports System.ServiceModel
Imports System.ServiceModel.Channels

''' <summary>
''' Holds only Shared members and caches nothing between calls, so every factory call builds a new
''' binding and a new client. The caller owns the returned client and is responsible for closing or
''' aborting it, as with any WCF client.
''' </summary>
Public Class WS
	''' <summary>
	''' The member names matter as well as the numbers, because GetURL builds its settings key from
	''' Servico.ToString(). Renaming a member silently changes which setting overrides its address;
	''' for example, ConsultaCadastro reads the key "wsNFeConsultaCadastro".
	''' </summary>
	Public Enum TipoServico
		Recepcao = 1
		RetRecepcao = 2
		Cancelamento = 3
		Inutilizacao = 4
		Consulta = 5
		Status = 6
        RecepcaoEvento = 7
        DownloadNFe = 8
        ConsultaCadastro = 9
        DFe = 10
    End Enum
    ''' <summary>
    ''' Passes NFCe through, so for MG and DF a True value resolves to the NFC-e host family, while
    ''' GO has a single address for both. Unlike Recepcao, RecepcaoEvento and InutilizaNFe, it
    ''' leaves ServicePointManager.SecurityProtocol untouched, so its connection uses whatever TLS
    ''' setting the process has at send time.
    ''' </summary>
    Public Shared Function Consulta(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String, ByVal NFCe As Boolean) As wsConsulta.NFeConsultaProtocolo4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.Consulta, Ambiente, Contingencia, NFCe)
        Dim wsConsulta As New wsConsulta.NFeConsultaProtocolo4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        ' The certificate has to be in ClientCredentials before the first call opens the channel,
        ' because the HTTPS transport element requires a client certificate. The two empty strings
        ' are passed to GetCertificado as they stand.
        wsConsulta.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        Return wsConsulta
    End Function

    ''' <summary>
    ''' Without a settings override, only DF in production and normal mode has an address for this
    ''' service. Any other state, homologation or contingency throws inside GetURL before the client
    ''' is built or the header is touched. The caller must pass a header instance, which this method
    ''' fills so it can be sent with the request.
    ''' </summary>
    Public Shared Function ConsultaCadastro(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByRef Cabecalho As wsConsultaCadastro.nfeCabecMsg, CertificadoSerialNumber As String, ByVal NFCe As Boolean) As wsConsultaCadastro.CadConsultaCadastro2Soap12Client
        Dim Url As String = GetURL(UF, TipoServico.ConsultaCadastro, Ambiente, Contingencia, NFCe)
        Dim wsConsultaCadastro As New wsConsultaCadastro.CadConsultaCadastro2Soap12Client(BindingPadrao(Url), New EndpointAddress(Url))
        wsConsultaCadastro.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        ' The header's state field comes from the same UF that chose the address, so the header
        ' and the endpoint cannot disagree about the state. The version string is fixed here, and
        ' each header type has its own: this one differs from DownloadNFe's "1.00".
        Cabecalho.cUF = UF
        Cabecalho.versaoDados = "3.10"
        Return wsConsultaCadastro
    End Function

    ''' <summary>
    ''' Without an override, this service is mapped only for MG, GO and DF in production and normal
    ''' mode. Homologation and contingency throw NotImplementedException for it. It fills the ByRef
    ''' header in the same way as ConsultaCadastro.
    ''' </summary>
    Public Shared Function DownloadNFe(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByRef Cabecalho As wsDownloadNF.nfeCabecMsg, CertificadoSerialNumber As String, ByVal NFCe As Boolean) As wsDownloadNF.NfeDownloadNFSoap12Client
        Dim Url As String = GetURL(UF, TipoServico.DownloadNFe, Ambiente, Contingencia, NFCe)
        Dim wsDownloadNFe As New wsDownloadNF.NfeDownloadNFSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))
        wsDownloadNFe.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        Cabecalho.cUF = UF
        Cabecalho.versaoDados = "1.00"
        Return wsDownloadNFe
    End Function
    ''' <summary>
    ''' No SVC branch maps Inutilizacao for any state, so Contingencia = True always ends in
    ''' NotImplementedException unless a settings override exists. NoVersaoTLS only chooses the TLS
    ''' version, as in the lines below.
    ''' </summary>
    Public Shared Function InutilizaNFe(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String, ByVal NoVersaoTLS As Integer, ByVal NFCe As Boolean) As wsInutilizacao.NFeInutilizacao4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.Inutilizacao, Ambiente, Contingencia, NFCe)
        Dim wsInutilizacao As New wsInutilizacao.NFeInutilizacao4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsInutilizacao.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        ' SecurityProtocol is a process-wide static, so it governs every HTTPS connection the
        ' process opens from now on, including those of clients built earlier by the other
        ' factories. Only 11 selects TLS 1.1; any other number, including 0 or 12, falls to the
        ' Else branch and selects TLS 1.2.
        If NoVersaoTLS = 11 Then
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11
        Else
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        End If
        Return wsInutilizacao
    End Function
    ''' <summary>
    ''' In contingency mode this resolves to an SVC address for MG, GO and DF. In normal mode, MG
    ''' and DF use NFCe to choose the host family. Example: DF, Producao, not contingency, NFCe
    ''' False, gives the NF-e authorisation address.
    ''' </summary>
    Public Shared Function Recepcao(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String, ByVal NoVersaoTLS As Integer, ByVal NFCe As Boolean) As wsRecepcao.NFeAutorizacao4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.Recepcao, Ambiente, Contingencia, NFCe)
        Dim wsRecepcao As New wsRecepcao.NFeAutorizacao4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsRecepcao.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        ' Same rule as in InutilizaNFe. The setting is applied when the client is built, not when
        ' it sends, so a later factory call with a different NoVersaoTLS changes the protocol used
        ' by this client's connections too.
        If NoVersaoTLS = 11 Then
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11
        Else
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        End If
        Return wsRecepcao
    End Function
    ''' <summary>
    ''' This is the only factory that can reach the AN branch, which maps nothing but this service.
    ''' MG, GO and DF have no SVC mapping for events, so Contingencia = True throws for them. AN
    ''' never checks the flag and returns its address either way.
    ''' </summary>
    Public Shared Function RecepcaoEvento(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String, ByVal NoVersaoTLS As Integer, ByVal NFCe As Boolean) As wsRecepcaoEvento.NFeRecepcaoEvento4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.RecepcaoEvento, Ambiente, Contingencia, NFCe)
        Dim wsRecepcaoEvento As New wsRecepcaoEvento.NFeRecepcaoEvento4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsRecepcaoEvento.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")

        ' The TLS choice and the behavior below can be applied in either order. Both must happen
        ' before the first call, because that call opens the channel.
        If NoVersaoTLS = 11 Then
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11
        Else
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        End If

        'Validação de Certificado digital para a MG
        If UF = TipoUF.MG Or UF = TipoUF.AN Then
            ' Endpoint behaviors are read when the channel is first opened, so the inspector has
            ' to be added here, before the client is returned and used. Only MG and AN get it; GO
            ' and DF event clients run without it.
            wsRecepcaoEvento.Endpoint.Behaviors.Add(New InspectorBehavior)
        End If
        Return wsRecepcaoEvento
    End Function
    ''' <summary>
    ''' For the same UF, Ambiente, Contingencia and NFCe, this resolves to the same host family as
    ''' Recepcao in every mapped case. It sets no TLS version, so it relies on the value last
    ''' written by one of the factories that do.
    ''' </summary>
    Public Shared Function RetRecepcao(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String, ByVal NFCe As Boolean) As wsRetRecepcao.NFeRetAutorizacao4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.RetRecepcao, Ambiente, Contingencia, NFCe)
        Dim wsRetRecepcao As New wsRetRecepcao.NFeRetAutorizacao4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsRetRecepcao.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        Return wsRetRecepcao
    End Function
    ''' <summary>
    ''' Has no NFCe parameter and passes False to GetURL, so for MG and DF it always yields the NF-e
    ''' status address and never the NFC-e one. GO and the SVC branches ignore the flag anyway.
    ''' </summary>
    Public Shared Function StatusServico(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, CertificadoSerialNumber As String) As wsStatusServico.NfeStatusServico4SoapClient
        Dim Url As String = GetURL(UF, TipoServico.Status, Ambiente, Contingencia, False)
        Dim wsStatusServico As New wsStatusServico.NfeStatusServico4SoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsStatusServico.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        Return wsStatusServico
    End Function
    ''' <summary>
    ''' Passes False for both Contingencia and NFCe, so only the normal-mode DFe cases apply. MG, GO
    ''' and DF share one production address. MG and GO homologation reuse that production address,
    ''' while DF homologation has its own. AN throws.
    ''' </summary>
    Public Shared Function NFeDistribuicaoDFe(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, CertificadoSerialNumber As String) As wsNFeDistribuicaoDFe.NFeDistribuicaoDFeSoapClient
        Dim Url As String = GetURL(UF, TipoServico.DFe, Ambiente, False, False)
        Dim wsStatusServico As New wsNFeDistribuicaoDFe.NFeDistribuicaoDFeSoapClient(BindingPadrao(Url), New EndpointAddress(Url))
        wsStatusServico.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, "", "")
        Return wsStatusServico
    End Function

    ''' <summary>
    ''' The scheme test ignores case, so "HTTPS:" also gets the TLS transport with client
    ''' certificate; any other prefix gets the plain HTTP element. Each call creates fresh elements,
    ''' so no binding element is shared between clients.
    ''' </summary>
    Private Shared Function BindingPadrao(ByVal Url As String) As Channels.Binding
        Dim strBinding As New CustomBinding

        ' In a CustomBinding the transport must be the last element, so encoding is added first.
        ' Swapping the two makes channel creation fail. An http address (from a setting: the
        ' stand-in on this machine) goes over plain http.
        strBinding.Elements.Add(TextMessageEncodingElement)
        strBinding.Elements.Add(If(Url.StartsWith("https:", StringComparison.OrdinalIgnoreCase), HttpsTransportElement(), New HttpTransportBindingElement()))

        ' TimeSpan(0, 3, 0) means 0 hours, 3 minutes and 0 seconds. The same 180-second limit
        ' applies to opening, sending, receiving and closing, so a reply slower than that aborts
        ' the call.
        Dim TimeOut As TimeSpan = New TimeSpan(0, 3, 0)
        strBinding.CloseTimeout = TimeOut
        strBinding.OpenTimeout = TimeOut
        strBinding.ReceiveTimeout = TimeOut
        strBinding.SendTimeout = TimeOut
        Return strBinding
    End Function

    ''' <summary>
    ''' MessageVersion.Soap12 means SOAP 1.2 envelopes with no WS-Addressing headers. Every client
    ''' built here therefore speaks SOAP 1.2, whichever binding its generated proxy class was named
    ''' after.
    ''' </summary>
    Private Shared Function TextMessageEncodingElement() As TextMessageEncodingBindingElement
        Dim rst As New TextMessageEncodingBindingElement
        ' The pool sizes only limit how many XML readers and writers are kept for reuse, not how
        ' many messages can be processed.
        rst.MaxReadPoolSize = 256
        rst.MaxWritePoolSize = 64
        rst.MessageVersion = MessageVersion.Soap12
        ' The reader quotas limit how replies are parsed. Nesting deeper than 92 levels, a single
        ' string longer than 32768 characters, or an array over 65536 items makes deserialisation
        ' fail with a quota error instead of reading on. A large base64 or XML text element in a
        ' reply has to fit within MaxStringContentLength.
        rst.ReaderQuotas.MaxDepth = 92
        rst.ReaderQuotas.MaxStringContentLength = 32768
        rst.ReaderQuotas.MaxArrayLength = 65536
        rst.ReaderQuotas.MaxBytesPerRead = 16384
        rst.ReaderQuotas.MaxNameTableCharCount = 65536
        ' UTF8Encoding created without arguments writes no byte order mark in front of outgoing
        ' messages.
        rst.WriteEncoding = New System.Text.UTF8Encoding

        Return rst
    End Function

    ''' <summary>
    ''' MaxReceivedMessageSize is 524288 bytes, which is 512 × 1024 or 512 KiB, so a larger reply is
    ''' rejected. In Buffered mode MaxBufferSize must not be smaller than MaxReceivedMessageSize,
    ''' which the equal values keep true; raise both together.
    ''' </summary>
    Private Shared Function HttpsTransportElement() As HttpsTransportBindingElement
        Dim rst As New HttpsTransportBindingElement
        rst.ManualAddressing = False
        rst.MaxBufferSize = 524288
        rst.MaxReceivedMessageSize = 524288
        rst.AllowCookies = False
        ' With Anonymous set, no HTTP-level authentication is sent. The client identifies itself
        ' only through the TLS client certificate that RequireClientCertificate demands below.
        rst.AuthenticationScheme = Net.AuthenticationSchemes.Anonymous
        rst.BypassProxyOnLocal = False
        rst.HostNameComparisonMode = HostNameComparisonMode.StrongWildcard
        ' Keep-alive lets consecutive calls to the same host reuse an open connection instead of
        ' repeating the TLS handshake.
        rst.KeepAliveEnabled = True
        rst.MaxBufferSize = 524288
        rst.TransferMode = TransferMode.Buffered
        rst.UnsafeConnectionNtlmAuthentication = False
        ' With the default web proxy disabled and no proxy address set, requests go straight to
        ' the host, so the BypassProxyOnLocal setting above has no effect.
        rst.UseDefaultWebProxy = False
        rst.RequireClientCertificate = True
        Return rst
    End Function

    ''' <summary>
    ''' Resolution runs in this order: settings override, then UF, then Ambiente (Producao or
    ''' anything else), then Contingencia, then service, then NFCe. Any Ambiente other than Producao
    ''' lands in a homologation branch. Example: DF, Inutilizacao, Producao, not contingency, NFCe
    ''' True goes DF → PROD → Normal → Inutilizacao and returns the NFC-e host.
    ''' </summary>
    Private Shared Function GetURL(ByVal UF As TipoUF, ByVal Servico As TipoServico, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, Optional ByVal NFCe As Boolean = False) As String
        ' An address in the settings, keyed "wsNFe" + the service (wsNFeRecepcao, wsNFeConsulta,
        ' wsNFeStatus, wsNFeDFe...), takes the place of SEFAZ's: the stand-in on this machine.
        Dim Configurado As String = System.Configuration.ConfigurationManager.AppSettings("wsNFe" & Servico.ToString())
        ' The override is checked before the UF, so one configured address serves every state,
        ' environment and contingency value for that service. It also skips every
        ' NotImplementedException below; for example, ConsultaCadastro for MG works only through
        ' its setting. An empty value counts as absent.
        If Not String.IsNullOrEmpty(Configurado) Then Return Configurado
        ' Only MG, GO, DF and AN are mapped. Any other TipoUF reaches the final Case Else.
        Select Case UF
            Case TipoUF.MG
                If Ambiente = TipoAmbiente.Producao Then 'PROD
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        Select Case Servico
                            Case TipoServico.Recepcao
                                ' For MG, NFCe picks between the NFC-e and NF-e hosts only in
                                ' normal mode; the SVC branch ignores it.
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeAutorizacao4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeAutorizacao4"
                                End If
                            Case TipoServico.RetRecepcao
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeRetAutorizacao4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeRetAutorizacao4"
                                End If
                            Case TipoServico.Inutilizacao
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeInutilizacao4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeInutilizacao4"
                                End If
                            Case TipoServico.Consulta
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeConsultaProtocolo4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeConsultaProtocolo4"
                                End If
                            Case TipoServico.Status
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeStatusServico4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeStatusServico4"
                                End If
                            Case TipoServico.RecepcaoEvento
                                If NFCe Then
                                    Return "https://nfce.fazenda.mg.gov.br/nfce/services/NFeRecepcaoEvento4"
                                Else
                                    Return "https://nfe.fazenda.mg.gov.br/nfe2/services/NFeRecepcaoEvento4"
                                End If
                            Case TipoServico.DFe
                                ' These two addresses are the same for every state: GO and DF
                                ' production return the same values for DFe and DownloadNFe.
                                Return "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case TipoServico.DownloadNFe
                                Return "https://www.nfe.fazenda.gov.br/NfeDownloadNF/NfeDownloadNF.asmx"
                            Case Else
                                ' No branch in this method maps Cancelamento. Here the Case Else
                                ' also catches ConsultaCadastro, so both throw for MG without a
                                ' setting.
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        ' The SVC branch maps only four services: Recepcao, RetRecepcao, Consulta
                        ' and Status. Inutilizacao, events, DFe, DownloadNFe and ConsultaCadastro
                        ' throw in contingency.
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://www.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://www.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://www.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://www.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                Else
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        ' MG homologation mirrors production's NF-e/NFC-e split but maps no
                        ' DownloadNFe, so that service throws outside production.
                        Select Case Servico
                            Case TipoServico.Recepcao
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeAutorizacao4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeAutorizacao4"
                                End If
                            Case TipoServico.RetRecepcao
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeRetAutorizacao4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeRetAutorizacao4"
                                End If
                            Case TipoServico.Inutilizacao
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeInutilizacao4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeInutilizacao4"
                                End If
                            Case TipoServico.Consulta
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeConsultaProtocolo4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeConsultaProtocolo4"
                                End If
                            Case TipoServico.Status
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeStatusServico4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeStatusServico4"
                                End If
                            Case TipoServico.RecepcaoEvento
                                If NFCe Then
                                    Return "https://hnfce.fazenda.mg.gov.br/nfce/services/NFeRecepcaoEvento4"
                                Else
                                    Return "https://hnfe.fazenda.mg.gov.br/nfe2/services/NFeRecepcaoEvento4"
                                End If
                            Case TipoServico.DFe
                                Return "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        ' The homologation SVC branch maps the same four services as the
                        ' production SVC branch, on separate hosts.
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://hom.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://hom.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                End If
            ' GO has no NFC-e split, so NFCe is ignored here. The "?wsdl" query stays part of the
            ' endpoint address that messages are posted to.
            Case TipoUF.GO
                If Ambiente = TipoAmbiente.Producao Then 'PROD
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeAutorizacao4?wsdl"
                            Case TipoServico.RetRecepcao
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeRetAutorizacao4?wsdl"
                            Case TipoServico.Inutilizacao
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeInutilizacao4?wsdl"
                            Case TipoServico.Consulta
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeConsultaProtocolo4?wsdl"
                            Case TipoServico.Status
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeStatusServico4?wsdl"
                            Case TipoServico.RecepcaoEvento
                                Return "https://nfe.sefaz.go.gov.br/nfe/services/NFeRecepcaoEvento4?wsdl"
                            Case TipoServico.DFe
                                Return "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case TipoServico.DownloadNFe
                                Return "https://www.nfe.fazenda.gov.br/NfeDownloadNF/NfeDownloadNF.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://www.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://www.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://www.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://www.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                Else
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        ' GO homologation maps no DownloadNFe, so that service throws outside
                        ' production, as it does for MG.
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeAutorizacao4?wsdl"
                            Case TipoServico.RetRecepcao
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeRetAutorizacao4?wsdl"
                            Case TipoServico.Inutilizacao
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeInutilizacao4?wsdl"
                            Case TipoServico.Consulta
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeConsultaProtocolo4?wsdl"
                            Case TipoServico.Status
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeStatusServico4?wsdl"
                            Case TipoServico.RecepcaoEvento
                                Return "https://homolog.sefaz.go.gov.br/nfe/services/NFeRecepcaoEvento4?wsdl"
                            Case TipoServico.DFe
                                Return "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://hom.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://hom.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                End If
            ' DF is the only state that maps ConsultaCadastro, and only in production and normal
            ' mode.
            Case TipoUF.DF
                If Ambiente = TipoAmbiente.Producao Then 'PROD
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        Select Case Servico
                            Case TipoServico.Recepcao
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/NfeAutorizacao/NFeAutorizacao4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/NfeAutorizacao/NFeAutorizacao4.asmx"
                                End If
                            Case TipoServico.RetRecepcao
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/NfeRetAutorizacao/NFeRetAutorizacao4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/NfeRetAutorizacao/NFeRetAutorizacao4.asmx"
                                End If
                            Case TipoServico.Inutilizacao
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao4.asmx"
                                End If
                            Case TipoServico.Consulta
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/NfeConsulta/NfeConsulta4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/NfeConsulta/NfeConsulta4.asmx"
                                End If
                            Case TipoServico.Status
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/NfeStatusServico/NfeStatusServico4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/NfeStatusServico/NfeStatusServico4.asmx"
                                End If
                            Case TipoServico.RecepcaoEvento
                                If NFCe Then
                                    Return "https://nfce.svrs.rs.gov.br/ws/recepcaoevento/recepcaoevento4.asmx"
                                Else
                                    Return "https://nfe.svrs.rs.gov.br/ws/recepcaoevento/recepcaoevento4.asmx"
                                End If
                            Case TipoServico.ConsultaCadastro
                                Return "https://cad.sefazrs.rs.gov.br/ws/cadconsultacadastro/cadconsultacadastro4.asmx"
                            Case TipoServico.DFe
                                Return "https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case TipoServico.DownloadNFe
                                Return "https://www.nfe.fazenda.gov.br/NfeDownloadNF/NfeDownloadNF.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://www.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://www.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://www.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://www.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                Else 'HOMOL
                    If Not Contingencia Then '-----------------------------------------------------> Normal
                        Select Case Servico
                            Case TipoServico.Recepcao
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/NfeAutorizacao/NFeAutorizacao4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/NfeAutorizacao/NFeAutorizacao4.asmx"
                                End If
                            Case TipoServico.RetRecepcao
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/NfeRetAutorizacao/NFeRetAutorizacao4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/NfeRetAutorizacao/NFeRetAutorizacao4.asmx"
                                End If
                            Case TipoServico.Inutilizacao
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/nfeinutilizacao/nfeinutilizacao4.asmx"
                                End If
                            Case TipoServico.Consulta
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/NfeConsulta/NfeConsulta4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/NfeConsulta/NfeConsulta4.asmx"
                                End If
                            Case TipoServico.Status
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/NfeStatusServico/NfeStatusServico4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/NfeStatusServico/NfeStatusServico4.asmx"
                                End If
                            Case TipoServico.RecepcaoEvento
                                If NFCe Then
                                    Return "https://nfce-homologacao.svrs.rs.gov.br/ws/recepcaoevento/recepcaoevento4.asmx"
                                Else
                                    Return "https://nfe-homologacao.svrs.rs.gov.br/ws/recepcaoevento/recepcaoevento4.asmx"
                                End If
                            Case TipoServico.DFe
                                Return "https://hom.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    Else '------------------------------------------------------------------------> SVC
                        Select Case Servico
                            Case TipoServico.Recepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeAutorizacao/NfeAutorizacao.asmx"
                            Case TipoServico.RetRecepcao
                                Return "https://hom.svc.fazenda.gov.br/NfeRetAutorizacao/NfeRetAutorizacao.asmx"
                            Case TipoServico.Consulta
                                Return "https://hom.svc.fazenda.gov.br/NfeConsulta2/NfeConsulta2.asmx"
                            Case TipoServico.Status
                                Return "https://hom.svc.fazenda.gov.br/NfeStatusServico2/NfeStatusServico2.asmx"
                            Case Else
                                Throw New NotImplementedException
                        End Select
                    End If
                End If
            ' AN maps RecepcaoEvento only and never reads Contingencia or NFCe, so both flags are
            ' ignored for it. Every other service throws.
            Case TipoUF.AN
                If Ambiente = TipoAmbiente.Producao Then 'PROD
                    Select Case Servico
                        Case TipoServico.RecepcaoEvento
                            Return "https://www.nfe.fazenda.gov.br/NFeRecepcaoEvento4/NFeRecepcaoEvento4.asmx"
                        Case Else
                            Throw New NotImplementedException
                    End Select
                Else 'HOMO
                    Select Case Servico
                        Case TipoServico.RecepcaoEvento
                            Return "https://hom.nfe.fazenda.gov.br/NFeRecepcaoEvento4/NFeRecepcaoEvento4.asmx"
                        Case Else
                            Throw New NotImplementedException
                    End Select
                End If
            Case Else
                ' Reached for any TipoUF outside the four mapped above, unless a settings override
                ' returned earlier.
                Throw New NotImplementedException("URL da UF não foi implementada")
        End Select
    End Function
End Class
