Imports System.Xml.Schema
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Static helpers for invoice XML, text escaping, taxpayer ID checks, access keys and
''' consumer-receipt lookup addresses.
''' </summary>
Public Class Util

#Region "XML"

    ''' <summary>
    ''' Método para serializar um objeto com base em um conjunto de namespaces.
    ''' </summary>
    ''' <param name="oData">Object a ser serializado.</param>
    ''' <param name="NameSpace">Namespaces que serão usados na serialização.</param>
    ''' <returns>Retorna o objeto serializado.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function Serializar(ByVal oData As Object, ByVal [NameSpace] As XmlSerializerNamespaces) As XmlDocument
        Dim oType As Type = oData.[GetType]()
        Dim oMemoryStream As MemoryStream = New MemoryStream()
        Dim oXmlDoc As XmlDocument = New XmlDocument()
        Dim oSerializer As XmlSerializer = New XmlSerializer(oType)
        Dim oSttings As XmlWriterSettings = New XmlWriterSettings() With {.Encoding = New UTF8Encoding(False)}
        Try
            ' The encoding is UTF-8 without a byte order mark, so the decoded string does not
            ' start with a BOM character before the XML declaration when it is passed to LoadXml.
            oSerializer.Serialize(XmlWriter.Create(oMemoryStream, oSttings), oData, [NameSpace])
            Dim sXML As String = oSttings.Encoding.GetString(oMemoryStream.ToArray())
            oXmlDoc.LoadXml(sXML)
        Catch ex As Exception
            Throw ex
        End Try
        Return oXmlDoc
    End Function

    ''' <summary>
    ''' Método para serializar um objeto com base em um Schema.
    ''' </summary>
    ''' <param name="oData">Object a ser serializado.</param>
    ''' <param name="Schema">Schema que será usado na serialização.</param>
    ''' <returns>Retorna o objeto serializado.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function Serializar(ByVal oData As Object, ByVal Schema As XmlSchemaSet) As XmlDocument
        Dim oType As Type = oData.[GetType]()
        Dim oMemoryStream As MemoryStream = New MemoryStream()
        Dim oXmlDoc As XmlDocument = New XmlDocument()
        Dim oSerializer As XmlSerializer = New XmlSerializer(oType)
        Dim oSttings As XmlWriterSettings = New XmlWriterSettings() With {.Encoding = New UTF8Encoding(False)}
        Dim nsSerialize As New XmlSerializerNamespaces
        ' Only the namespaces of the first schema in the set are used. An empty set leaves the
        ' namespaces empty.
        For Each sch As XmlSchema In Schema.Schemas
            nsSerialize = sch.Namespaces
            Exit For
        Next
        oSerializer.Serialize(XmlWriter.Create(oMemoryStream, oSttings), oData, nsSerialize)
        Dim sXML As String = oSttings.Encoding.GetString(oMemoryStream.ToArray())
        oXmlDoc.LoadXml(sXML)
        Return oXmlDoc
    End Function
    

    ''' <summary>
    ''' Método para deserializar um XML para um determinado object.
    ''' </summary>
    ''' <param name="oData">Object a ser utilizado para leitura do XML.</param>
    ''' <param name="Xml">XML a ser deserializados.</param>
    ''' <returns>OBJECT do tipo esperado, ex: (vConsNFe)Deserializar(New vConsNFe(), XML)</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function Deserializar(ByVal oData As Object, ByVal Xml As String) As Object
        Dim type As Type = oData.[GetType]()
        Dim serializer As XmlSerializer = New XmlSerializer(type)
        ' The text is encoded as UTF-8 bytes before it is parsed.
        oData = serializer.Deserialize(StringTOStream(Xml))
        Return oData
    End Function

    ''' <summary>
    ''' Método para deserializar um XML para um determinado object.
    ''' </summary>
    ''' <param name="oData">Object a ser utilizado para leitura do XML.</param>
    ''' <param name="Xml">XML a ser deserializados.</param>
    ''' <returns>OBJECT do tipo esperado, ex: (vConsNFe)Deserializar(New vConsNFe(), XML)</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function Deserializar(ByVal oData As Object, ByVal Xml As Byte()) As Object
        Dim type As Type = oData.[GetType]()
        Dim serializer As XmlSerializer = New XmlSerializer(type)
        Dim ms As MemoryStream = New MemoryStream(Xml)
        oData = serializer.Deserialize(ms)
        Return oData
    End Function

    ''' <summary>
    ''' Método para deserializar um XML para um determinado object.
    ''' </summary>
    ''' <param name="input">XML a ser deserializado.</param>
    ''' <returns>OBJECT do tipo esperado.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function Deserializar(Of T As Class)(ByVal input As String) As Object
        Dim ser = New XmlSerializer(GetType(T))

        Using sr = New StringReader(input)
            Return DirectCast(ser.Deserialize(sr), T)
        End Using
    End Function

    ''' <summary>
    ''' Método para converter uma string em Stream.
    ''' </summary>
    ''' <param name="str">String de entrada.</param>
    ''' <returns>Retorna uma String em Stream.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function StringTOStream(ByVal str As String) As Stream
        Dim encoding As New UTF8Encoding
        Dim sArray() As Byte
        sArray = encoding.GetBytes(str)
        Dim stream As New MemoryStream(sArray)
        Return stream
    End Function

    ''' <summary>
    ''' Método para ESCAPAR o texto enviado para a SEFAZ.
    ''' </summary>
    ''' <param name="Texto">Texto a ser escapado.</param>
    ''' <returns>Retorna o texto escapado e sem acentos.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function TrataCaracters(ByVal Texto As String) As String
        If Texto = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL" Then
            Return Texto
        Else
            If String.IsNullOrEmpty(Texto) Then Return Nothing
            If Not Texto.Trim = String.Empty Then
                ' The ampersand is escaped first, so the entities added on the following lines are
                ' not escaped a second time.
                Texto = Texto.Replace("&", "&amp;")
                Texto = Texto.Replace("<", "&lt;")
                Texto = Texto.Replace(">", "&gt;")
                Texto = Texto.Replace(Chr(34), "&quot;")
                Texto = Texto.Replace(Chr(39), "&#39;")
                ' Hyphens, slashes and dots are removed from all other text, after escaping. The
                ' entities produced above contain none of these characters.
                Texto = Texto.Replace("-", "")
                Texto = Texto.Replace("/", "")
                Texto = Texto.Replace(".", "")

                Return RetiraAcentos(Texto.Trim)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Método para DESESCAPAR o texto enviado para a SEFAZ.
    ''' </summary>
    ''' <param name="Texto">Texto a ser desescapado.</param>
    ''' <returns>Retorna o codigo com código desescapado.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function RecuperaCaracters(ByVal Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then Return Nothing
        If Not Texto.Trim = String.Empty Then
            Texto = Texto.Replace("&lt;", "<")
            Texto = Texto.Replace("&gt;", ">")
            Texto = Texto.Replace("&quot;", Chr(34))
            Texto = Texto.Replace("&#39;", Chr(39))
            Texto = Texto.Replace("&amp;", "&")

            Return Texto.Trim
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Método para retirar os acentos de um texto.
    ''' </summary>
    ''' <param name="text">Texto de entrada.</param>
    ''' <returns>Retorna o texto sem acentos.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function RetiraAcentos(ByVal text As String) As String
        Dim sb As New StringBuilder()
        ' FormD splits an accented letter into its base letter and a combining mark, and the marks
        ' are then dropped. For example, "São Ação" becomes "Sao Acao".
        Dim arrayText() As Char = text.Normalize(NormalizationForm.FormD).ToCharArray()
        For Each letter As Char In arrayText
            If Not CharUnicodeInfo.GetUnicodeCategory(letter) = UnicodeCategory.NonSpacingMark Then sb.Append(letter)
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "CPF"

    ''' <summary>
    ''' Método de validação de CPF.
    ''' </summary>
    ''' <param name="CPF">CPF a ser validado.</param>
    ''' <returns>Retorna TRUE caso seja Valido.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function ValidaCPF(ByVal CPF As String) As Boolean
        Dim wCPFCalculo As String
        Dim wTotalDigito As Integer
        Dim wTotalResto As Integer
        Dim wDVS As String
        Dim wDVSCalculo As String
        Dim wPeso As Integer
        Dim wCount As Integer
        Dim wRetornoCPF As Boolean

        wCPFCalculo = CPF.Trim.Replace(".", "").Replace("-", "")

        ' Input longer than 11 digits is accepted only when its extra leading part is zero.
        ' Otherwise the last 11 digits are kept. Non-numeric text makes Convert throw.
        If wCPFCalculo.Length > 11 Then
            If Convert.ToInt32(wCPFCalculo.Substring(0, wCPFCalculo.Length - 11)) <> 0 Then
                Return False
            Else
                wCPFCalculo = wCPFCalculo.Substring(wCPFCalculo.Length - 11, 11)
            End If
        End If

        wTotalDigito = 0
        wDVS = Nothing

        ' Input with fewer than nine characters makes Substring throw.
        wDVSCalculo = wCPFCalculo.Substring(0, 9)

        wDVS = Nothing
        wTotalResto = 0

        wPeso = 10
        wCount = 0

        For wCount = 0 To wDVSCalculo.Length - 1
            wTotalDigito = wTotalDigito + (Convert.ToInt32(wDVSCalculo(wCount).ToString()) * wPeso)
            wPeso = wPeso - 1
        Next

        If wTotalDigito Mod 11 < 2 Then
            wTotalResto = 0
        Else
            wTotalResto = 11 - (wTotalDigito Mod 11)
        End If

        wDVS = wTotalResto.ToString

        wTotalDigito = 0
        wDVSCalculo = wDVSCalculo + wDVS
        wPeso = 11

        For wCount = 0 To wDVSCalculo.Length - 1
            wTotalDigito = wTotalDigito + ((Convert.ToInt32(wDVSCalculo(wCount).ToString())) * wPeso)
            wPeso = wPeso - 1
        Next

        If wTotalDigito Mod 11 < 2 Then
            wTotalResto = 0
        Else
            wTotalResto = 11 - (wTotalDigito Mod 11)
        End If

        wDVS = wDVS & wTotalResto

        If wDVS = wCPFCalculo.Substring(9) Then
            wRetornoCPF = True
        Else
            wRetornoCPF = False
        End If

        Return wRetornoCPF
    End Function

#End Region

#Region "Regionalização"
    ''' <summary>
    ''' This one shared instance is returned to every caller, and every read sets the separator and
    ''' decimal settings on it again.
    ''' </summary>
    Private Shared Culture As CultureInfo

    ''' <summary>
    ''' Propriedade para resgatar a regionalização necessária para a NFe.
    ''' </summary>
    ''' <value>Retorna o valor da variável.</value>
    ''' <returns>Retorna o valor da variável.</returns>
    ''' <remarks>Estático.</remarks>    
    Public Shared ReadOnly Property GetRegionalizacao() As CultureInfo
        Get
            ' en-US gives a dot as the decimal separator. Together with an empty group separator
            ' and 8 digits, 1234.5 formatted with "N" becomes "1234.50000000".
            If Culture Is Nothing Then Culture = New CultureInfo("en-US")
            'O separador de milhar é Branco
            Culture.NumberFormat.NumberGroupSeparator = ""
            'Número de casas decimais é 8
            Culture.NumberFormat.NumberDecimalDigits = 8

            Return Culture
        End Get
    End Property

#End Region

#Region "Acesso"

    ''' <summary>
    ''' Método para montar uma chave de acesso.
    ''' </summary>
    ''' <param name="UF">Código da UF do emitente do Documento Fiscal (2 posições).</param>
    ''' <param name="DataEmissao">Ano e Mês de emissão AAMM.</param>
    ''' <param name="CNPJ">CNPJ do emitente.</param>
    ''' <param name="Serie">Serie do Documento Fiscal.</param>
    ''' <param name="NumenroNF">Numero NFe de 9 posições.</param>
    ''' <param name="TipoEmissao">Forma de emissão da NFe.</param>
    ''' <param name="CodigoNumenro">Código Numérico.</param>
    ''' <param name="Modelo">Modelo do Documento Fiscal (55 ou 65).</param>
    ''' <returns>Retorna uma string de chave de acesso válida.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function GetChaveAcesso(ByVal UF As Int32, ByVal DataEmissao As DateTime, ByVal CNPJ As String, ByVal Serie As String, ByVal NumenroNF As String, ByVal TipoEmissao As Int32, ByVal CodigoNumenro As Int32, ByVal Modelo As String) As String
        Dim wChaveAcesso As String
        Dim wDVChaveAcesso As String

        ' The key is 43 digits only when UF has 2 digits and CNPJ has 14, because neither is
        ' padded. Series, number and code are left-padded to 3, 9 and 8 digits but are not
        ' truncated. Those parts are 4 for yyMM, 2 for the model and 1 for the emission type.
        wChaveAcesso = UF.ToString + DataEmissao.ToString("yyMM") + CNPJ + Modelo + Serie.PadLeft(3, "0") + NumenroNF.PadLeft(9, "0") + TipoEmissao.ToString + CodigoNumenro.ToString.PadLeft(8, "0")

        ' O Dígito Verificador será calculado dos 43 dígitos da Chave de Acesso usando módulo 11
        wDVChaveAcesso = DvBase11(wChaveAcesso)
        wChaveAcesso += wDVChaveAcesso

        Return wChaveAcesso
    End Function

    ''' <summary>
    ''' Weights cycle 2 to 9 from the rightmost digit. A remainder of 0 or 1 gives "0", otherwise 11
    ''' minus the remainder, so the result is always one digit. For example, "12" gives 2×2 + 1×3 =
    ''' 7, so the digit is 4. A non-digit character, such as a minus sign from a negative code,
    ''' makes Parse throw, and that error is rethrown with a key-generation message.
    ''' </summary>
    Private Shared Function DvBase11(ByVal Numero As String) As String
        Try
            Dim Peso As Integer
            Dim Total As Integer
            Dim Num As Integer
            Peso = 2
            Total = 0
            For wCount As Integer = (Numero.Length - 1) To 0 Step -1
                Total = Total + ((Int32.Parse(Numero(wCount).ToString)) * Peso)
                Peso = Peso + 1
                If Peso > 9 Then Peso = 2
            Next
            Num = Total Mod 11
            If Num > 1 Then
                Return (11 - Num).ToString
            Else
                Return "0"
            End If
        Catch ex As Exception
            Throw New Exception("Erro na geração da chave de acesso." + ex.Message)
        End Try
    End Function

#End Region

#Region "Controle de Acesso"

    ''' <summary>
    ''' Método para retornar a conexão com o SQL de log das Notas emitidas com a API.
    ''' </summary>
    ''' <returns>Conexão pela string da configuração DsConexaoXmlNFe.</returns>
    ''' <remarks>Estático.</remarks>
    Public Shared Function ObterConxao() As SqlConnection
        Return New SqlConnection(If(System.Configuration.ConfigurationManager.AppSettings("DsConexaoXmlNFe"), "Server=203.0.113.10,1500;Database=xmlNFe;User Id=<USER_ID>;Password=<PASSWORD>"))
    End Function

#End Region

    ''' <summary>
    ''' The return type is Object. UrlDoQRCode changes the result only for DF, GO and MG. Any state
    ''' not listed falls to the Case Else address. CE appears only in the homologation list, so in
    ''' production it also gets the default.
    ''' </summary>
    Public Shared Function GetConsultaNFCe(ByVal UF As String, ByVal Homologacao As Boolean, ByVal UrlDoQRCode As Boolean)
        If Not Homologacao Then
            Select Case UF
                Case "AC"
                    Return "http://sefaznet.ac.gov.br/nfce/consulta"
                Case "AP"
                    Return "https://www.sefaz.ap.gov.br/sate/seg/SEGf_AcessarFuncao.jsp?cdFuncao=FIS_1261"
                Case "AM"
                    Return "http://sistemas.sefaz.am.gov.br/nfceweb/formConsulta.do"
                Case "BA"
                    Return "http://nfe.sefaz.ba.gov.br/servicos/nfce/default.aspx"
                Case "DF"
                    If UrlDoQRCode Then
                        Return "http://dec.fazenda.df.gov.br/ConsultarNFCe.aspx"
                    Else
                        Return "http://www.fazenda.df.gov.br/nfce/consulta"
                    End If
                Case "GO"
                    If UrlDoQRCode Then
                        Return "http://nfe.sefaz.go.gov.br/nfeweb/sites/nfce/danfeNFCe"
                    Else
                        Return "http://www.sefaz.go.gov.br/nfce/consulta"
                    End If
                Case "MA"
                    Return "http://www.nfce.sefaz.ma.gov.br/portal/consultaNFe.do?method=preFilterCupom&"
                Case "MT"
                    Return "http://www.sefaz.mt.gov.br/nfce/consultanfce"
                Case "MG"
                    If UrlDoQRCode Then
                        Return "https://nfce.fazenda.mg.gov.br/portalnfce/sistema/qrcode.xhtml"
                    Else
                        Return "http://nfce.fazenda.mg.gov.br/portalnfce"
                    End If
                Case "PA"
                    Return "https://appnfc.sefa.pa.gov.br/portal/view/consultas/nfce/consultanfce.seam"
                Case "PB"
                    Return "http://www.receita.pb.gov.br/nfce"
                Case "PR"
                    Return "http://www.fazenda.pr.gov.br"
                Case "PI"
                    Return "http://webas.sefaz.pi.gov.br/nfceweb/consultarNFCe.jsf"
                Case "RJ"
                    Return "http://www.nfce.fazenda.rj.gov.br/consulta"
                Case "RN"
                    Return "http://nfce.set.rn.gov.br/consultarNFCe.aspx"
                Case "RS"
                    Return "https://www.sefaz.rs.gov.br/NFCE/NFCE-COM.aspx"
                Case "RO"
                    Return "http://www.nfce.sefin.ro.gov.br"
                Case "RR"
                    Return "https://www.sefaz.rr.gov.br/nfce/servlet/wp_consulta_nfce"
                Case "SE"
                    Return "http://www.nfce.se.gov.br/portal/portalNoticias.jsp"
                Case Else
                    Return "http://www.nfe.go.gov.br"
            End Select
        Else
            Select Case UF
                Case "AC"
                    Return "http://hml.sefaznet.ac.gov.br/nfce/consulta"
                Case "AP"
                    Return "https://www.sefaz.ap.gov.br/sate1/seg/SEGf_AcessarFuncao.jsp?cdFuncao=FIS_1261"
                Case "AM"
                    Return "http://homnfce.sefaz.am.gov.br/nfceweb/formConsulta.do"
                Case "BA"
                    Return "http://hnfe.sefaz.ba.gov.br/servicos/nfce/default.aspx"
                Case "CE"
                    Return "http://nfceh.sefaz.ce.gov.br/pages/consultaNota.jsf"
                Case "DF"
                    If UrlDoQRCode Then
                        Return "http://dec.fazenda.df.gov.br/ConsultarNFCe.aspx"
                    Else
                        Return "http://www.fazenda.df.gov.br/nfce/consulta"
                    End If
                Case "GO"
                    If UrlDoQRCode Then
                        Return "http://homolog.sefaz.go.gov.br/nfeweb/sites/nfce/danfeNFCe"
                    Else
                        Return "http://www.nfce.go.gov.br/post/ver/214413/consulta-nfc-e-homologacao"
                    End If
                Case "MA"
                    Return "http://www.hom.nfce.sefaz.ma.gov.br/portal/consultarNFCe.jsp"
                Case "MT"
                    Return "http://www.sefaz.mt.gov.br/nfce/consultanfce"
                Case "MG"
                    If UrlDoQRCode Then
                        Return "https://nfce.fazenda.mg.gov.br/portalnfce/sistema/qrcode.xhtml"
                    Else
                        Return "http://hnfce.fazenda.mg.gov.br/portalnfce"
                    End If
                Case "PA"
                    Return "https://appnfc.sefa.pa.gov.br/portal-homologacao/view/consultas/nfce/consultanfce.seam"
                Case "PB"
                    Return "http://www.receita.pb.gov.br/nfce"
                Case "PR"
                    Return "http://www.fazenda.pr.gov.br"
                Case "PI"
                    Return "http://webas.sefaz.pi.gov.br/nfceweb-homologacao/consultarNFCe.jsf"
                Case "RJ"
                    Return "http://www.nfce.fazenda.rj.gov.br/consulta"
                Case "RN"
                    Return "http://nfce.set.rn.gov.br/consultarNFCe.aspx"
                Case "RS"
                    Return "https://www.sefaz.rs.gov.br/NFCE/NFCE-COM.aspx"
                Case "RO"
                    Return "http://www.nfce.sefin.ro.gov.br"
                Case "RR"
                    Return "http://200.174.88.103:8080/nfce/servlet/wp_consulta_nfce"
                Case "SE"
                    Return "http://200.174.88.103:8080/nfce/servlet/wp_consulta_nfce"
                Case Else
                    Return "http://www.nfe.go.gov.br"
            End Select
        End If
    End Function

End Class
