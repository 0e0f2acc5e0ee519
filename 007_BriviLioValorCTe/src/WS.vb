' Builds ready-to-use SOAP 1.2 clients for the CT-e web services, with one factory method per
' service. Each factory asks GetURL for the endpoint, wraps it in the binding from BindingPadrao,
' and attaches the client certificate from certificado.GetCertificado. It also fills the caller's
' message header with cUF and versaoDados, so that header should be sent with the client it came
' with. GetURL first uses an address from the app settings. Otherwise it picks a built-in address
' by state, environment and contingency, and on that path it also sets the process-wide
' ServicePointManager.SecurityProtocol. As a result, the TLS versions in force for later HTTPS
' connections depend on the last address GetURL resolved that way.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Security.Cryptography.X509Certificates

Public Class WS

    ''' <summary>
    ''' GetURL turns the member names into the settings key via ToString, so renaming a member
    ''' changes which setting is read. Status is the only member mapped to a different key,
    ''' StatusServico.
    ''' </summary>
    Public Enum TipoServico As Integer
        Recepcao = 1
        RetRecepcao = 2
        Cancelamento = 3
        Inutilizacao = 4
        Consulta = 5
        Status = 6
        RecepcaoEvento = 7
    End Enum

    ''' <summary>
    ''' Retorna client de consulta
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function Consulta(UF As TipoUF, ByRef Cabecalho As wsCteConsulta.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteConsulta.CteConsultaSoap12Client

        ' GetURL can throw NotImplementedException: for a state with no built-in addresses, or for
        ' a service missing from the chosen branch. Nothing is caught here, so the exception
        ' reaches the caller before any client exists.
        Dim Url As String = GetURL(UF, TipoServico.Consulta, Ambiente, Contingencia)
        ' The same URL goes to BindingPadrao, so the transport element it picks (https or plain
        ' http) always matches the endpoint's scheme.
        Dim _Client As New wsCteConsulta.CteConsultaSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        ' The certificate is set on ClientCredentials. Because the https transport element has
        ' RequireClientCertificate on, it is presented during the TLS handshake on https
        ' addresses.
        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        ' CInt takes the numeric value of the TipoUF member, not its name, and writes it into the
        ' caller's header.
        Cabecalho.cUF = CInt(UF).ToString
        ' Every factory in this class stamps the same header version, "3.00".
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' Retorna client de Inutilização
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function Inutiliza(UF As TipoUF, ByRef Cabecalho As wsCteInutilizacao.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteInutilizacao.CteInutilizacaoSoap12Client

        ' The contingency branches of GetURL have no Inutilizacao case. With Contingencia True and
        ' no address in the settings, this call throws NotImplementedException.
        Dim Url As String = GetURL(UF, TipoServico.Inutilizacao, Ambiente, Contingencia)
        Dim _Client As New wsCteInutilizacao.CteInutilizacaoSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        Cabecalho.cUF = CInt(UF).ToString
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' Retorna client de Recepção
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function Recepcao(UF As TipoUF, ByRef Cabecalho As wsCteRecepcao.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteRecepcao.CteRecepcaoSoap12Client

        ' With a configured address or a state GetURL knows, both the normal and contingency
        ' branches return an address for Recepcao.
        Dim Url As String = GetURL(UF, TipoServico.Recepcao, Ambiente, Contingencia)
        Dim _Client As New wsCteRecepcao.CteRecepcaoSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        Cabecalho.cUF = CInt(UF).ToString
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' Retorna client de Recepção de eventos
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function RecepcaoEvento(UF As TipoUF, ByRef Cabecalho As wsCteRecepcaoEvento.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteRecepcaoEvento.CteRecepcaoEventoSoap12Client

        ' The contingency branches of GetURL have no RecepcaoEvento case. As with Inutiliza,
        ' Contingencia True without a configured address throws here.
        Dim Url As String = GetURL(UF, TipoServico.RecepcaoEvento, Ambiente, Contingencia)
        Dim _Client As New wsCteRecepcaoEvento.CteRecepcaoEventoSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        Cabecalho.cUF = CInt(UF).ToString
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' Retorna client de Ret Recepção
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function RetRecepcao(UF As TipoUF, ByRef Cabecalho As wsCteRetRecepcao.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteRetRecepcao.CteRetRecepcaoSoap12Client

        ' RetRecepcao has an address in all four built-in branches (production or not, contingency
        ' or not).
        Dim Url As String = GetURL(UF, TipoServico.RetRecepcao, Ambiente, Contingencia)
        Dim _Client As New wsCteRetRecepcao.CteRetRecepcaoSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        Cabecalho.cUF = CInt(UF).ToString
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' Retorna client de Status de serviço
    ''' </summary>
    ''' <param name="UF">TipoUF</param>
    ''' <param name="Cabecalho">cteCabecMsg Por referencia</param>
    ''' <param name="Ambiente">TipoAmbiente</param>
    ''' <param name="CertificadoSerialNumber">SerialNumero do Certificado</param>
    ''' <param name="CertificadoFileNme">Caminho Completo do Certificado</param>
    ''' <param name="CertificadoPassword">Senha do Certificado</param>
    ''' <param name="Contingencia">Ambiente em contigencia</param>
    ''' <returns></returns>
    Public Shared Function StatusServico(UF As TipoUF, ByRef Cabecalho As wsCteStatusServico.cteCabecMsg, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String, Contingencia As Boolean) As wsCteStatusServico.CteStatusServicoSoap12Client

        ' TipoServico.Status is looked up in the settings as wsCteStatusServico, which matches
        ' this client's name rather than the enum member's.
        Dim Url As String = GetURL(UF, TipoServico.Status, Ambiente, Contingencia)
        Dim _Client As New wsCteStatusServico.CteStatusServicoSoap12Client(BindingPadrao(Url), New EndpointAddress(Url))

        _Client.ClientCredentials.ClientCertificate.Certificate = certificado.GetCertificado(CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword)
        Cabecalho.cUF = CInt(UF).ToString
        Cabecalho.versaoDados = "3.00"
        Return _Client


    End Function

    ''' <summary>
    ''' SOAP 1.2 over https with the client certificate; over plain http when the address (from a
    ''' setting) is the stand-in on this machine.
    ''' </summary>
    Private Shared Function BindingPadrao(Url As String) As Channels.Binding

        ' In a CustomBinding the transport element must come last, so the encoding element is
        ' added first and the transport second.
        Dim bindgCustom As New CustomBinding
        bindgCustom.Elements.Add(TextMessageEncodingElement)
        bindgCustom.Elements.Add(If(Url.StartsWith("https:", StringComparison.OrdinalIgnoreCase), HttpsTransportElement(), New HttpTransportBindingElement()))
        ' One three-minute span is shared by all four timeouts, so opening, sending, receiving and
        ' closing each get up to 3 minutes.
        Dim tempoConexao As New TimeSpan(0, 3, 0)
        bindgCustom.CloseTimeout = tempoConexao
        bindgCustom.OpenTimeout = tempoConexao
        bindgCustom.ReceiveTimeout = tempoConexao
        bindgCustom.SendTimeout = tempoConexao

        Return bindgCustom

    End Function

    Private Shared Function TextMessageEncodingElement() As TextMessageEncodingBindingElement

        ' The reader quotas below limit the replies this client can parse. For example, a reply
        ' holding a single text value longer than 32768 characters fails to read even though it
        ' fits within the 524288-byte message size.
        Dim textMessage As New TextMessageEncodingBindingElement
        textMessage.MaxReadPoolSize = 256
        textMessage.MaxWritePoolSize = 64
        ' The message version must be Soap12 to match the generated Soap12Client proxies the
        ' factories return.
        textMessage.MessageVersion = MessageVersion.Soap12
        textMessage.ReaderQuotas.MaxDepth = 92
        textMessage.ReaderQuotas.MaxStringContentLength = 32768
        textMessage.ReaderQuotas.MaxArrayLength = 65536
        textMessage.ReaderQuotas.MaxBytesPerRead = 16384
        textMessage.ReaderQuotas.MaxNameTableCharCount = 65536
        ' UTF8Encoding created with no arguments writes no byte-order mark in outgoing messages.
        textMessage.WriteEncoding = New Text.UTF8Encoding()

        Return textMessage

    End Function

    Private Shared Function HttpsTransportElement() As HttpsTransportBindingElement

        Dim https As New HttpsTransportBindingElement
        https.ManualAddressing = False
        ' 524288 bytes is 512 KB. In Buffered transfer mode, WCF requires MaxBufferSize to equal
        ' MaxReceivedMessageSize, so both must be changed together.
        https.MaxBufferSize = 524288
        https.MaxReceivedMessageSize = 524288
        https.AllowCookies = False
        ' Anonymous HTTP authentication is used because the caller's identity comes only from the
        ' client certificate at the TLS layer.
        https.AuthenticationScheme = Net.AuthenticationSchemes.Anonymous
        https.BypassProxyOnLocal = False
        https.DecompressionEnabled = False
        https.HostNameComparisonMode = HostNameComparisonMode.StrongWildcard
        https.KeepAliveEnabled = True
        https.MaxBufferSize = 524288
        https.TransferMode = TransferMode.Buffered
        https.UnsafeConnectionNtlmAuthentication = False
        ' With the default web proxy off, and no proxy address set, requests go straight to the
        ' endpoint.
        https.UseDefaultWebProxy = False
        ' The server can then demand the certificate that the factories put on ClientCredentials.
        ' Without one, the handshake with such a server fails.
        https.RequireClientCertificate = True

        Return https

    End Function

    ''' <summary>
    ''' Resolution runs in order: first a non-empty app setting, then the built-in table, which only
    ''' has addresses for TipoUF.MG, and finally an exception.
    ''' </summary>
    Private Shared Function GetURL(UF As TipoUF, Servico As TipoServico, Ambiente As TipoAmbiente, Contingencia As Boolean) As String
        ' An address in the settings, keyed as the client's folder (wsCteRecepcao, wsCteConsulta...),
        ' takes the place of SEFAZ's: the stand-in on this machine.
        Dim Configurado As String = System.Configuration.ConfigurationManager.AppSettings("wsCte" & If(Servico = TipoServico.Status, "StatusServico", Servico.ToString()))
        ' Only a non-empty value wins, e.g. setting wsCteConsulta for TipoServico.Consulta. An
        ' empty value falls through to the built-in table. This early return leaves
        ' SecurityProtocol untouched.
        If Not String.IsNullOrEmpty(Configurado) Then Return Configurado
        Select Case UF
            Case TipoUF.MG
                ' Only TipoAmbiente.Producao gets the production addresses. Every other
                ' TipoAmbiente value takes the Case Else branch below.
                Select Case Ambiente
                    Case TipoAmbiente.Producao
                        If Not Contingencia Then
                            ' The protocol is set before the address is returned and stays in
                            ' effect for the whole process. It allows TLS 1.1 or 1.2 for this and
                            ' every later HTTPS connection.
                            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
                            Select Case Servico
                                Case TipoServico.Recepcao
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteRecepcao"
                                Case TipoServico.RetRecepcao
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteRetRecepcao"
                                Case TipoServico.Cancelamento
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteCancelamento"
                                Case TipoServico.Inutilizacao
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteInutilizacao"
                                Case TipoServico.Consulta
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteConsulta"
                                Case TipoServico.Status
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/CteStatusServico"
                                Case TipoServico.RecepcaoEvento
                                    Return "https://cte.fazenda.mg.gov.br/cte/services/RecepcaoEvento"
                                Case Else
                                    Throw New NotImplementedException
                            End Select
                        Else
                            ' The contingency branch narrows the process-wide protocol to TLS 1.2
                            ' only. This holds even when the service then turns out to be
                            ' unsupported and the code throws.
                            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

                            ' This table covers five services: Recepcao, RetRecepcao,
                            ' Cancelamento, Consulta and Status. Inutilizacao and RecepcaoEvento
                            ' reach Case Else and throw.
                            Select Case Servico
                                Case TipoServico.Recepcao
                                    Return "https://nfe.fazenda.sp.gov.br/cteWEB/services/cteRecepcao.asmx"
                                Case TipoServico.RetRecepcao
                                    Return "https://nfe.fazenda.sp.gov.br/cteWEB/services/CteRetRecepcao.asmx"
                                Case TipoServico.Cancelamento
                                    Return "https://nfe.fazenda.sp.gov.br/cteWEB/services/CteCancelamento.asmx"
                                Case TipoServico.Consulta
                                    Return "https://nfe.fazenda.sp.gov.br/cteWEB/services/CteConsulta.asmx"
                                Case TipoServico.Status
                                    Return "https://nfe.fazenda.sp.gov.br/cteWEB/services/CteStatusServico.asmx"
                                Case Else
                                    Throw New NotImplementedException
                            End Select
                        End If

                    ' This branch mirrors the production one with its own addresses, keeps the
                    ' same protocol settings, and covers the same services in each contingency
                    ' mode.
                    Case Else

                        If Not Contingencia Then
                            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
                            Select Case Servico
                                Case TipoServico.Recepcao
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteRecepcao"
                                Case TipoServico.RetRecepcao
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteRetRecepcao"
                                Case TipoServico.Cancelamento
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteCancelamento"
                                Case TipoServico.Inutilizacao
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteInutilizacao"
                                Case TipoServico.Consulta
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteConsulta"
                                Case TipoServico.Status
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/CteStatusServico"
                                Case TipoServico.RecepcaoEvento
                                    Return "https://hcte.fazenda.mg.gov.br/cte/services/RecepcaoEvento"
                                Case Else
                                    Throw New NotImplementedException
                            End Select
                        Else
                            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                            ' Like the production contingency table, this one has no Inutilizacao
                            ' or RecepcaoEvento case.
                            Select Case Servico
                                Case TipoServico.Recepcao
                                    Return "https://homologacao.nfe.fazenda.sp.gov.br/cteWEB/services/cteRecepcao.asmx"
                                Case TipoServico.RetRecepcao
                                    Return "https://homologacao.nfe.fazenda.sp.gov.br/cteWEB/services/CteRetRecepcao.asmx"
                                Case TipoServico.Cancelamento
                                    Return "https://homologacao.nfe.fazenda.sp.gov.br/cteWEB/services/CteCancelamento.asmx"
                                Case TipoServico.Consulta
                                    Return "https://homologacao.nfe.fazenda.sp.gov.br/cteWEB/services/CteConsulta.asmx"
                                Case TipoServico.Status
                                    Return "https://homologacao.nfe.fazenda.sp.gov.br/cteWEB/services/CteStatusServico.asmx"
                                Case Else
                                    Throw New NotImplementedException
                            End Select
                        End If
                End Select

        End Select
        ' Reached for every TipoUF other than MG when no address is configured, since the outer
        ' Select has no other case.
        Throw New NotImplementedException("URL da UF não foi implementada")
    End Function


End Class
