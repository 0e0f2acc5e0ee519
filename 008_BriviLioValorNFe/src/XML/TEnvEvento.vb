' Builds, signs, sends and stores an envEvento batch holding a single event: a cancellation, a
' recipient manifestation or a correction letter. Each full constructor fills evento(0) with its
' own type code, Id, author and detail, then calls Assinar as its last step. Assinar serializes
' the object, signs infEvento with the certificate chosen by serial number, validates it against
' the schema and copies the Signature back into evento(0). GetXML then reproduces the signed
' document, and Enviar, Salvar and SalvarCCeBanco all rely on it. Enviar picks the national
' endpoint when cOrgao is 91 and the given state's endpoint otherwise.
Option Explicit On


Namespace XML
    '''<remarks/>
    <Global.System.Serializable(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe"), _
     Global.System.Xml.Serialization.XmlRootAttribute("envEvento", [Namespace]:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TEnvEvento
        '''VERSÃO 100
        '"ID110110" + ChaveAcesso + TSeqEvento

        ''' <summary>
        ''' Registra na base de dados
        ''' </summary>
        ''' <param name="CnpjEmitente"></param>
        ''' <param name="CnpjDestinatario">Cnpj do destinararuio</param>
        ''' <remarks></remarks>
        Public Sub SalvarCCeBanco(ByVal CnpjEmitente As String, ByVal CnpjDestinatario As String)
            ' The connection is opened inside the Try, so the Finally can close it whether the
            ' open, the command or the file write fails.
            Dim Con As SqlClient.SqlConnection = Util.ObterConxao()

            Try
                Con.Open()

                Dim Sql As New Text.StringBuilder
                ' The batch acts as an upsert keyed on the access key with NoTipo fixed at 1. The
                ' UPDATE runs only when a matching row exists and the INSERT only when none does,
                ' so calling this twice for the same key does not add a second row.
                Sql.AppendLine("IF EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 1)")
                Sql.AppendLine("UPDATE EventoNfe SET DsCnpjEmitente = @DsCnpjEmitente, DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario, DsXML = @DsXML WHERE DsChave = @DsChave and NoTipo = 1")
                Sql.AppendLine("")
                Sql.AppendLine("IF NOT EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 1)")
                Sql.AppendLine("INSERT INTO EventoNfe (DsChave, NoTipo, DsCnpjEmitente, DsCnpjOuCPFDestinatario, DsXML) VALUES (@DsChave, 1, @DsCnpjEmitente, @DsCnpjOuCPFDestinatario, @DsXML)")

                Dim Cmd As New SqlClient.SqlCommand(Sql.ToString, Con)
                ' The key comes from the first event with any "NFe" text removed, so a key held
                ' with or without that prefix maps to the same row.
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsChave", evento(0).infEvento.chNFe.Replace("NFe", "")))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjEmitente", CnpjEmitente))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjOuCPFDestinatario", CnpjDestinatario))
                ' The XML is stored as the UTF-8 bytes of the document GetXML produces at this
                ' moment, signature included.
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(GetXML.OuterXml)))
                Cmd.ExecuteNonQuery()

                ' After the database write, the same XML is written to the XmlDeContingencia
                ' folder under the common files path. For key K the file is named "KCCe-env.xml".
                Salvar(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + evento(0).infEvento.chNFe.Replace("NFe", "") + "CCe-env.xml")
            Catch ex As Exception
                ' On any failure the same file is still written and the exception is absorbed, so
                ' the method returns normally. Only an error thrown by Salvar itself leaves this
                ' block.
                Salvar(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + evento(0).infEvento.chNFe.Replace("NFe", "") + "CCe-env.xml")
            Finally
                ' The connection is closed only when it is not already closed, which also covers
                ' an Open that failed.
                If Con.State <> ConnectionState.Closed Then Con.Close()
            End Try
        End Sub

        Private _tEventoInfEventoDetEventoDescEvento As TEventoInfEventoDetEventoDescEvento

        Private idLoteField As String

        ''' <summary>
        ''' Holds the events serialized as repeated evento elements. Every constructor here
        ''' allocates exactly one, and the other members read only index 0.
        ''' </summary>
        Private eventoField() As TEvento

        Private versaoField As String

        ''' <summary>
        ''' Creates an empty instance, as LerArqvuivo and Assinar need for deserialization. It
        ''' leaves every field Nothing and does not sign.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Builds a cancellation event from an authorized note nf. IcCancelamentoPorSubustituicao
        ''' False gives a plain cancellation; True gives a substitution cancellation, which also
        ''' fills author fields and the referenced key chNFeRef.
        ''' </summary>
        Public Sub New(ByVal CNPJ As String, nf As TNfeProc, xJust As String, IdUF As TipoUF, ByVal SerialNumber As String, IcCancelamentoPorSubustituicao As Boolean, chNFeRef As String)
            versao = "1.00"
            ' The batch id is the local time to the second; a time of 14:05:09 gives the ending
            ' "140509". Two batches built within the same second get the same id.
            idLote = Date.Now.ToString("yyyyMMddHHmmss")
            ReDim evento(0)
            evento(0) = New TEvento
            '  Preenchendo Dados
            evento(0).versao = "1.00"
            evento(0).infEvento = New TEventoInfEvento
            If IcCancelamentoPorSubustituicao = True Then
                evento(0).infEvento.tpEvento = "110112"
            Else
                evento(0).infEvento.tpEvento = "110111"
            End If
            evento(0).infEvento.nSeqEvento = "1"
            ' The key is the note's infNFe Id with "NFe" removed, so the event Id below is built
            ' from the bare key.
            evento(0).infEvento.chNFe = nf.NFe.infNFe.Id.Replace("NFe", "")

            If IcCancelamentoPorSubustituicao = True Then
                ' The Id is "ID" + type code + key + "0" + sequence. With sequence "1" and key K
                ' this gives "ID110112K01".
                evento(0).infEvento.Id = "ID" + "110112" + evento(0).infEvento.chNFe + "0" + evento(0).infEvento.nSeqEvento
            Else
                evento(0).infEvento.Id = "ID" + "110111" + evento(0).infEvento.chNFe + "0" + evento(0).infEvento.nSeqEvento
            End If
            ' cOrgao is the numeric value of IdUF, so Enviar sends this event to that state's
            ' endpoint unless the value is 91.
            evento(0).infEvento.cOrgao = CInt(IdUF)
            ' The environment is copied from the note instead of being passed in, so the event
            ' targets the same environment as the note.
            evento(0).infEvento.tpAmb = nf.NFe.infNFe.ide.tpAmb
            evento(0).infEvento.Item = CNPJ
            ' The document number is written as a CPF element when Util.ValidaCPF accepts it, and
            ' as CNPJ otherwise.
            If Util.ValidaCPF(CNPJ) = True Then
                evento(0).infEvento.ItemElementName = ItemChoiceType.CPF
            Else
                evento(0).infEvento.ItemElementName = ItemChoiceType.CNPJ
            End If

            ' The event time is ten minutes before the local clock and includes the UTC offset. A
            ' local time of 14:30:00 at -03:00 gives "...T14:20:00-03:00".
            evento(0).infEvento.dhEvento = Date.Now.AddMinutes(-10).ToString("yyyy-MM-ddTHH:mm:sszzz")
            evento(0).infEvento.verEvento = TEventoInfEventoVerEvento.Item100

            evento(0).infEvento.detEvento = New TEventoInfEventoDetEvento
            evento(0).infEvento.detEvento.versao = TEventoInfEventoDetEventoVersao.Item100
            If IcCancelamentoPorSubustituicao = True Then
                ' Only the substitution variant fills tpAutor, cOrgaoAutor (the state number as
                ' text) and verAplic. A plain cancellation leaves them Nothing.
                evento(0).infEvento.detEvento.descEvento = "Cancelamento por substituicao"
                evento(0).infEvento.detEvento.tpAutor = 1
                evento(0).infEvento.detEvento.cOrgaoAutor = CStr(CInt(IdUF))
                evento(0).infEvento.detEvento.verAplic = "1.00"
            Else
                evento(0).infEvento.detEvento.descEvento = "Cancelamento"
            End If

            ' The protocol number is read from the note's authorization protocol, so nf must
            ' contain protNFe and infProt.
            evento(0).infEvento.detEvento.nProt = nf.protNFe.infProt.nProt
            evento(0).infEvento.detEvento.xJust = xJust
            If IcCancelamentoPorSubustituicao = True Then evento(0).infEvento.detEvento.chNFeRef = chNFeRef
            ' Signing must stay last: Assinar serializes the values as they are now, and anything
            ' assigned later is not covered by the stored Signature.
            Assinar(SerialNumber, "", "")
        End Sub

        ''' <summary>
        ''' Builds a manifestation event. cOrgao is fixed at 91 here, which makes Enviar use the
        ''' national (AN) endpoint.
        ''' </summary>
        Public Sub New(CNPJ As String, ByVal Ambiente As TipoAmbiente, chaveAcesso As String, xJust As String, TipoEvento As TEventoInfEventoDetEventoDescEvento, ByVal SerialNumber As String)
            versao = "1.00"
            idLote = Date.Now.ToString("yyyyMMddHHmmss")
            ReDim evento(0)
            evento(0) = New TEvento

            ' Preenchendo Dados
            evento(0).versao = "1.00"
            evento(0).infEvento = New TEventoInfEvento
            ' Maps the chosen enum value to its type code. Cancelamento throws
            ' NotImplementedException, so cancellations must use the first constructor.
            Select Case TipoEvento
                Case TEventoInfEventoDetEventoDescEvento.Cancelamento
                    Throw New NotImplementedException
                Case TEventoInfEventoDetEventoDescEvento.CienciadaOperacao
                    evento(0).infEvento.tpEvento = "210210"
                Case TEventoInfEventoDetEventoDescEvento.ConfirmacaodaOperacao
                    evento(0).infEvento.tpEvento = "210200"
                Case TEventoInfEventoDetEventoDescEvento.DesconhecimentodaOperacao
                    evento(0).infEvento.tpEvento = "210220"
                Case TEventoInfEventoDetEventoDescEvento.OperacaonaoRealizada
                    evento(0).infEvento.tpEvento = "210240"
            End Select
            evento(0).infEvento.nSeqEvento = "1"
            evento(0).infEvento.chNFe = chaveAcesso
            ' The Id uses the same layout as in the first constructor, giving "ID210210K01" for
            ' Ciencia with key K. tpEvento is already a digit string, so the Replace of "Item"
            ' changes nothing.
            evento(0).infEvento.Id = "ID" + evento(0).infEvento.tpEvento.ToString.Replace("Item", "") + evento(0).infEvento.chNFe + "0" + evento(0).infEvento.nSeqEvento
            evento(0).infEvento.cOrgao = 91
            ' Producao maps to "1"; any other environment maps to "2".
            evento(0).infEvento.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, "1", "2")
            evento(0).infEvento.Item = CNPJ
            If Util.ValidaCPF(CNPJ) = True Then
                evento(0).infEvento.ItemElementName = ItemChoiceType.CPF
            Else
                evento(0).infEvento.ItemElementName = ItemChoiceType.CNPJ
            End If
            evento(0).infEvento.dhEvento = Date.Now.AddMinutes(-10).ToString("yyyy-MM-ddTHH:mm:sszzz")
            evento(0).infEvento.verEvento = TEventoInfEventoVerEvento.Item100

            evento(0).infEvento.detEvento = New TEventoInfEventoDetEvento
            evento(0).infEvento.detEvento.versao = TEventoInfEventoDetEventoVersao.Item100
            Select Case TipoEvento
                Case TEventoInfEventoDetEventoDescEvento.Cancelamento
                    Throw New NotImplementedException
                Case TEventoInfEventoDetEventoDescEvento.CienciadaOperacao
                    evento(0).infEvento.detEvento.descEvento = "Ciencia da Operacao"
                Case TEventoInfEventoDetEventoDescEvento.ConfirmacaodaOperacao
                    evento(0).infEvento.detEvento.descEvento = "Confirmacao da Operacao"
                Case TEventoInfEventoDetEventoDescEvento.DesconhecimentodaOperacao
                    evento(0).infEvento.detEvento.descEvento = "Desconhecimento da Operacao"
                Case TEventoInfEventoDetEventoDescEvento.OperacaonaoRealizada
                    evento(0).infEvento.detEvento.descEvento = "Operacao nao Realizada"
            End Select
            ' Only OperacaonaoRealizada carries the justification; the other types ignore xJust.
            If TipoEvento = TEventoInfEventoDetEventoDescEvento.OperacaonaoRealizada Then evento(0).infEvento.detEvento.xJust = xJust
            Assinar(SerialNumber, "", "")
        End Sub

        ''' <summary>
        ''' Builds a correction-letter event. The caller supplies SeqEvento, which becomes the last
        ''' part of the Id after "0".
        ''' </summary>
        Public Sub New(CNPJ As String, Ambiente As TipoAmbiente, chaveAcesso As String, Correcoes As List(Of String), SeqEvento As String, SerialNumber As String)
            versao = "1.00"
            idLote = Date.Now.ToString("yyyyMMddHHmmss")
            ReDim evento(0)
            evento(0) = New TEvento
            ' Preenchendo Dados
            evento(0).versao = "1.00"
            evento(0).infEvento = New TEventoInfEvento
            evento(0).infEvento.tpEvento = "110110"
            evento(0).infEvento.nSeqEvento = SeqEvento
            evento(0).infEvento.chNFe = chaveAcesso
            ' With SeqEvento "2" and key K, the Id becomes "ID110110K02".
            evento(0).infEvento.Id = "ID110110" + evento(0).infEvento.chNFe + "0" + evento(0).infEvento.nSeqEvento
            ' cOrgao is the first two characters of the key parsed as an integer. A key shorter
            ' than two characters, or one starting with non-digits, throws here.
            evento(0).infEvento.cOrgao = Convert.ToInt32(chaveAcesso.Substring(0, 2))
            evento(0).infEvento.tpAmb = If(Ambiente = TipoAmbiente.Producao, "1", "2")
            evento(0).infEvento.Item = CNPJ
            If Util.ValidaCPF(CNPJ) = True Then
                evento(0).infEvento.ItemElementName = ItemChoiceType.CPF
            Else
                evento(0).infEvento.ItemElementName = ItemChoiceType.CNPJ
            End If

            evento(0).infEvento.dhEvento = Date.Now.AddMinutes(-10).ToString("yyyy-MM-ddTHH:mm:sszzz") '  "2012-08-06T19:42:0-02:00"

            evento(0).infEvento.verEvento = TEventoInfEventoVerEvento.Item100
            evento(0).infEvento.detEvento = New TEventoInfEventoDetEvento
            evento(0).infEvento.detEvento.versao = TEventoInfEventoDetEventoVersao.Item100
            evento(0).infEvento.detEvento.descEvento = "Carta de Correcao"
            ' xCorrecao is reset first so the loop below builds the text from an empty string.
            evento(0).infEvento.detEvento.xCorrecao = ""
            ' Each correction gets the prefix "EVENTO: " and a trailing space. For {"A","B"} this
            ' gives "EVENTO: A EVENTO: B " before Util.TrataCaracters runs; an empty list leaves
            ' "".
            For Each Correcao As String In Correcoes
                evento(0).infEvento.detEvento.xCorrecao &= Convert.ToString("EVENTO: ") + Correcao + " "
            Next
            evento(0).infEvento.detEvento.xCorrecao = Util.TrataCaracters(evento(0).infEvento.detEvento.xCorrecao)
            ' This fixed conditions-of-use text goes into every correction event. It must be set
            ' before Assinar so the signature covers it.
            evento(0).infEvento.detEvento.xCondUso = "A Carta de Correcao e disciplinada pelo paragrafo 1o-A do art. 7o do Convenio S/N, de 15 de dezembro de 1970 e pode ser utilizada para regularizacao de erro ocorrido na emissao de documento fiscal, desde que o erro nao esteja relacionado com: I - as variaveis que determinam o valor do imposto tais como: base de calculo, aliquota, diferenca de preco, quantidade, valor da operacao ou da prestacao; II - a correcao de dados cadastrais que implique mudanca do remetente ou do destinatario; III - a data de emissao ou de saida."

            Assinar(SerialNumber, "", "")
        End Sub

        ''' <summary>
        ''' Obtem uma inst;ancia do ws de evento e envia o evento
        ''' </summary>
        ''' <param name="UF"></param>
        ''' <param name="Ambiente"></param>
        ''' <param name="Contingencia"></param>
        ''' <param name="CertificadoSerialNumber"></param>
        ''' <param name="NoVersaoTLS"></param>
        ''' <param name="NFCe"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Enviar(UF As TipoUF, Ambiente As TipoAmbiente, Contingencia As Boolean, CertificadoSerialNumber As String, NoVersaoTLS As Integer, NFCe As Boolean) As TRetEnvEvento
            Try
                Dim Webservice As wsRecepcaoEvento.NFeRecepcaoEvento4SoapClient = Nothing
                ' Events with cOrgao 91, as set by the manifestation constructor, go to the
                ' national (AN) endpoint. Every other value uses the UF passed in.
                If Me.evento(0).infEvento.cOrgao = 91 Then
                    Webservice = WS.RecepcaoEvento(TipoUF.AN, Ambiente, Contingencia, CertificadoSerialNumber, NoVersaoTLS, NFCe)
                Else
                    Webservice = WS.RecepcaoEvento(UF, Ambiente, Contingencia, CertificadoSerialNumber, NoVersaoTLS, NFCe)
                End If

                ' GetXML reserializes the object, including the Signature that Assinar copied in,
                ' so the document sent carries the signature.
                Dim xmlDoc As System.Xml.XmlDocument = GetXML()

                Dim valida As New ValidaXML
                valida.Validar(xmlDoc.OuterXml, "envEvento_v1.00.xsd")

                'Envia o xml
                Dim retorno As System.Xml.XmlNode = Webservice.nfeRecepcaoEvento(xmlDoc)

                Dim Evento As New TRetEnvEvento
                ' The reply node's outer XML is deserialized into a new TRetEnvEvento.
                Evento = Util.Deserializar(Evento, retorno.OuterXml)

                Return Evento
            Catch ex As Exception
                ' One specific endpoint-not-listening message is replaced by a no-internet
                ' message. Every other exception is rethrown.
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hnfe.fazenda.mg.gov.br/nfe2/services/RecepcaoEvento capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") > -1 Then Throw New Exception("Erro de conexão com a internet  'Este computador esta sem acesso a Internet'")
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Obtem o objeto no formato XMLDocument
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetXML() As System.Xml.XmlDocument
            'cria um xml de retorno
            Dim Ns As New System.Xml.Serialization.XmlSerializerNamespaces
            ' Mapping the empty prefix to the NFe namespace makes it the default namespace, so
            ' elements are written without a prefix.
            Ns.Add("", "http://www.portalfiscal.inf.br/nfe")

            'Retorna o xml
            Return Util.Serializar(Me, Ns)
        End Function

        ''' <summary>
        ''' Assina e retorna o Xml Assinado no formato texto(XmlDocument.OuterXML)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Assinar(SerialNumber As String, FileNme As String, Password As String) As String
            Dim Ns As New System.Xml.Serialization.XmlSerializerNamespaces
            Ns.Add("", "http://www.portalfiscal.inf.br/nfe")
            ' This serializes the current state, which has no Signature yet at this point.
            Dim xmlDoc As System.Xml.XmlDocument = Util.Serializar(Me, Ns)

            ' Signs the infEvento element with the certificate looked up by serial number. The
            ' file name and password are passed as empty strings.
            certificado.Assinar(xmlDoc, "infEvento", certificado.GetCertificado(SerialNumber, FileNme, Password), "evento")

            Dim valida As New ValidaXML
            ' Only a document that passes the schema check keeps its signature. Otherwise the
            ' exception makes the calling constructor fail.
            If valida.Validar(xmlDoc.OuterXml, "envEvento_v1.00.xsd") Then
                ' The signed XML is deserialized into a throwaway instance only to lift its
                ' Signature into evento(0). Later GetXML calls then emit the signed form without
                ' signing again.
                Me.evento(0).Signature = DirectCast(Util.Deserializar(New TEnvEvento, xmlDoc.OuterXml), TEnvEvento).evento(0).Signature
                Return xmlDoc.OuterXml
            Else
                Throw New Exception("Erro ao gera a NFe.")
            End If
        End Function

        ''' <summary>
        ''' Rebuilds an instance from a saved XML file without signing, keeping whatever Signature
        ''' the file holds.
        ''' </summary>
        Public Shared Function LerArqvuivo(path As String) As TEnvEvento
            Dim XmlText As String = System.IO.File.ReadAllText(path)
            Dim Evento As New TEnvEvento
            Evento = Util.Deserializar(Evento, XmlText)

            Return Evento
        End Function

        Public Sub Salvar(path As String)
            ' Overwrites any existing file at path with the current XML.
            System.IO.File.WriteAllText(path, GetXML.OuterXml)
        End Sub

        Public Property idLote() As String
            Get
                Return Me.idLoteField
            End Get
            Set(value As String)
                Me.idLoteField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("evento")> _
        Public Property evento() As TEvento()
            Get
                Return Me.eventoField
            End Get
            Set(value As TEvento())
                Me.eventoField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property versao() As String
            Get
                Return Me.versaoField
            End Get
            Set(value As String)
                Me.versaoField = value
            End Set
        End Property

    End Class
End Namespace
