' Models CT-e messages as XmlSerializer classes: a batch of documents to submit, a cancellation or
' correction-letter event, a request to void a range of numbers, an event paired with its reply,
' and several air-transport parts. Constructors fill the data. The event and voiding constructors
' end by signing: they serialize, sign the inner element, validate against a schema and copy the
' signature back. Enviar then builds a SOAP header, gets a client from WS, sends the serialized
' document and turns the reply into a return type with Util.Deserializar. Event records are
' upserted into EventoNfe and also written to XML files.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.Serialization
Imports BriviLio.ValorCTe.XML
Imports BriviLio.ValorCTe.wsCteInutilizacao
Imports BriviLio.ValorCTe.wsCteRecepcaoEvento
Imports BriviLio.ValorCTe.wsCteRecepcao
Imports BriviLio.Valor.Comum

Namespace XML


    ''' <summary>
    ''' Root element enviCTe, holding one lot of up to 50 CTe elements. Fields marked XmlIgnore
    ''' never reach the XML; they only carry connection and certificate settings from the
    ''' constructor to Enviar.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte"), _
     System.Xml.Serialization.XmlRootAttribute("enviCTe", [Namespace]:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
    Public Class TEnviCTe

        ''' <summary>
        ''' UF and Ambiente choose the endpoint in WS.Recepcao. The three certificate values are
        ''' passed to it unchanged. All five stay unset when the parameterless constructor is used,
        ''' for example when the serializer builds the object.
        ''' </summary>
        <XmlIgnore()> Private UF As TipoUF
        <XmlIgnore()> Private Ambiente As TipoAmbiente
        <XmlIgnore()> Private CertificadoSerialNumber As String
        <XmlIgnore()> Private CertificadoFileNme As String
        <XmlIgnore()> Private CertificadoPassword As String

        Private idLoteField As String

        ''' <summary>
        ''' Stays Nothing until the first AddCTE call or until the CTe property is set; Enviar
        ''' treats both Nothing and a zero-length array as an empty lot.
        ''' </summary>
        Private cTeField() As TCTe

        Private versaoField As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Use this constructor when the lot will be sent. The parameterless one leaves versao, UF,
        ''' Ambiente and the certificate fields empty.
        ''' </summary>
        Public Sub New(ByVal idLote As String, ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String)
            ' Changes the culture of the whole calling thread, not only of this object, so any
            ' later number or date formatting on that thread follows Util.GetRegionalizacao.
            System.Threading.Thread.CurrentThread.CurrentCulture = Util.GetRegionalizacao
            Me.idLote = idLote
            ' Fixed layout version written as the versao attribute; it must match the
            ' enviCTe_v3.00.xsd schema used in Enviar.
            Me.versao = "3.00"
            Me.UF = UF
            Me.Ambiente = Ambiente
            Me.CertificadoSerialNumber = CertificadoSerialNumber
            Me.CertificadoFileNme = CertificadoFileNme
            Me.CertificadoPassword = CertificadoPassword
        End Sub

        ''' <summary>
        ''' Appends one document and returns True, or returns False without change once the lot
        ''' already holds 50. A first call on an empty lot creates a one-element array.
        ''' </summary>
        Public Function AddCTE(ByVal novoCte As TCTe) As Boolean
            If CTe Is Nothing Then
                ReDim CTe(0)
                CTe(0) = novoCte
                Return True
            Else
                ' With 49 documents, ReDim Preserve to upper bound 49 gives 50 slots and the new
                ' one goes into index 49. The next call sees Length 50 and falls through to Return
                ' False.
                If CTe.Length < 50 Then
                    ' The old length used as the new upper bound grows the array by exactly one.
                    ' Preserve keeps the documents already added.
                    ReDim Preserve Me.cTeField(CTe.Length())
                    CTe(CTe.Length() - 1) = novoCte
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Contingencia is passed only to WS.Recepcao, which chooses the client. The XML itself is
        ''' the same either way.
        ''' </summary>
        Public Function Enviar(ByVal Contingencia As Boolean) As TRetEnviCTe
            Try

                If Me.CTe IsNot Nothing AndAlso Me.CTe.Length > 0 Then

                    Dim cabec As New wsCteRecepcao.cteCabecMsg
                    ' WS.Recepcao fills cabec and returns the client; the same cabec object must
                    ' then go into cteRecepcaoLote.
                    Dim soapRetorno As wsCteRecepcao.CteRecepcaoSoap12Client = WS.Recepcao(Me.UF, cabec, Me.Ambiente, Me.CertificadoSerialNumber, Me.CertificadoFileNme, Me.CertificadoPassword, Contingencia)

                    Dim doc As XmlDocument = Me.GetXML
                    Dim ValidaXmlCTe As New BriviLio.ValorCTe.ValidaXML
                    ' The lot is checked against the enviCTe_v3.00.xsd schema after serialization
                    ' and before transmission, so it is the exact document that is sent.
                    ValidaXmlCTe.Validar(doc.OuterXml(), "enviCTe_v3.00.xsd")

                    ' The whole XmlDocument is passed as the message body. The reply arrives as a
                    ' raw XmlNode.
                    Dim retornoXmlCTe As XmlNode = soapRetorno.cteRecepcaoLote(cabec, doc)

                    Dim Retorno = New TRetEnviCTe()
                    ' The reply's outer XML is deserialized into a new TRetEnviCTe, which replaces
                    ' the empty instance passed in.
                    Retorno = Util.Deserializar(Retorno, retornoXmlCTe.OuterXml)

                    Return Retorno
                End If

                ' Reached when there is no document to send, whether CTe is Nothing or an empty
                ' array set through the property.
                Throw New Exception("Não existe CTe no lote para enviar.")

            Catch ex As Exception

                Throw ex

            End Try
        End Function

        ''' <summary>
        ''' Serializes with the CT-e namespace as the default prefix, so elements carry no prefix.
        ''' The document is rebuilt on each call, so it reflects the current state.
        ''' </summary>
        Public Function GetXML() As XmlDocument
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            Return Util.Serializar(Me, nsep)
        End Function

        Public Property idLote() As String
            Get
                Return Me.idLoteField
            End Get
            Set(value As String)
                Me.idLoteField = value
            End Set
        End Property

        ''' <summary>
        ''' Each array item becomes a separate repeated CTe element directly under enviCTe, with no
        ''' wrapper element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("CTe")> _
        Public Property CTe() As TCTe()
            Get
                Return Me.cTeField
            End Get
            Set(value As TCTe())
                Me.cTeField = value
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

    ''' <summary>
    ''' Root element eventoCTe. Each non-empty constructor builds one event and signs it at once.
    ''' Any later change to infEvento is not covered by the stored Signature.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte"), _
     System.Xml.Serialization.XmlRootAttribute("eventoCTe", [Namespace]:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
    Public Class TEvento

        Private infEventoField As TEventoInfEvento

        Private signatureField As SignatureType

        Private versaoField As String

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Builds a cancellation event, type 110111. The access key is taken from cte.CTe.infCte.Id
        ''' with "CTe" removed, and the protocol number from cte.protCTe. Both branches must be
        ''' present.
        ''' </summary>
        Public Sub New(ByVal CNPJ As String, ByVal cte As BriviLio.ValorCTe.XML.cteProc, ByVal xJust As String, ByVal IdUF As Integer, ByVal SerialNumber As String)
            Me.versao = "3.00"

            ''Cria a informaçãoo do Evento'
            Me.infEvento = New TEventoInfEvento
            ' For a 44-character key, the Id is "ID110111" + key + "01", 54 characters. The
            ' trailing "01" matches the fixed nSeqEvento of 1.
            Me.infEvento.Id = "ID110111" + cte.CTe.infCte.Id.Replace("CTe", "") + "01"
            Me.infEvento.cOrgao = IdUF
            Me.infEvento.tpAmb = cte.CTe.infCte.ide.tpAmb
            Me.infEvento.CNPJ = CNPJ
            ' The same stripped key as in the Id, so chCTe and Id always refer to the same
            ' document.
            Me.infEvento.chCTe = cte.CTe.infCte.Id.Replace("CTe", "")
            ' The format gives local time ten minutes behind the clock, with its offset, for
            ' example "2024-05-10T14:20:00-03:00" at 14:30 in a UTC-3 zone.
            Me.infEvento.dhEvento = DateTime.Now.AddMinutes(-10).ToString("yyyy-MM-ddTHH:mm:sszzz")
            Me.infEvento.tpEvento = "110111"
            ' The cancellation sequence is always 1, so a second cancellation of the same key gets
            ' the same Id.
            Me.infEvento.nSeqEvento = "1"


            Me.infEvento.detEvento = New TEventoInfEventoDetEvento
            Me.infEvento.detEvento.versaoEvento = "3.00"

            'Monta o corpo do cancelaemo'
            Dim oCancelamento As New BriviLio.ValorCTe.XML.evCancCTe(cte.protCTe.infProt.nProt, xJust)

            ' Only the root element of the evCancCTe document goes into Any. It is embedded as the
            ' event detail inside detEvento.
            Me.infEvento.detEvento.Any = oCancelamento.GetXML.DocumentElement

            'assina o xml com o certificado'
            Assinar(SerialNumber)

        End Sub


        ''' <summary>
        ''' Builds a correction-letter event, type 110110. The access key and the sequence number
        ''' come straight from the caller instead of from an existing document.
        ''' </summary>
        Public Sub New(ByVal CNPJ As String, ByVal ChaveAcesso As String, ByVal Correcoes As List(Of evCCeCTeInfCorrecao), ByVal Ambiente As TAmb, SequencialCartaCorrecao As Integer, ByVal SerialNumber As String)

            Me.versao = "3.00"

            ''Cria a informaçãoo do Evento'
            Me.infEvento = New TEventoInfEvento
            ' The sequence is padded to two digits in the Id, so 3 gives "...03". A value of 100
            ' stays "100" and makes the Id one character longer.
            Me.infEvento.Id = "ID110110" + ChaveAcesso + SequencialCartaCorrecao.ToString().PadLeft(2, "0")
            ' cOrgao is the first two characters of the access key. A key shorter than two
            ' characters throws here.
            Me.infEvento.cOrgao = ChaveAcesso.Substring(0, 2)
            Me.infEvento.tpAmb = Ambiente
            Me.infEvento.CNPJ = CNPJ
            Me.infEvento.chCTe = ChaveAcesso
            Me.infEvento.dhEvento = DateTime.Now.AddMinutes(-10).ToString("yyyy-MM-ddTHH:mm:sszzz")
            Me.infEvento.tpEvento = "110110"
            ' Unlike the Id, nSeqEvento is not padded: sequence 3 is written "3".
            Me.infEvento.nSeqEvento = SequencialCartaCorrecao.ToString()


            Me.infEvento.detEvento = New TEventoInfEventoDetEvento
            Me.infEvento.detEvento.versaoEvento = "3.00"

            'Monta o corpo da carta de correção'
            Dim CartaCorrecao As New BriviLio.ValorCTe.XML.evCCeCTe(Correcoes)

            ' The correction list is serialized by evCCeCTe, and only its root element is embedded
            ' in detEvento.
            Me.infEvento.detEvento.Any = CartaCorrecao.GetXML.DocumentElement

            'assina o xml com o certificado'
            Assinar(SerialNumber)

        End Sub


        ''' <summary>
        ''' Callers ignore the returned XML string. What matters is the side effect of setting
        ''' Signature. The empty FileNme and Password defaults are passed to GetCertificado as they
        ''' are.
        ''' </summary>
        Private Function Assinar(ByVal SerialNumber As String, Optional ByVal FileNme As String = "", Optional ByVal Password As String = "") As String
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            ' Signature is still Nothing at this point, so the serialized document holds only the
            ' unsigned infEvento that is about to be signed.
            Dim doc As XmlDocument = Util.Serializar(Me, nsep)

            ' Signs the infEvento element of this temporary document; the object itself gets the
            ' result only through the copy below.
            certificado.Assinar(doc, "infEvento", certificado.GetCertificado(SerialNumber, FileNme, Password), "")

            If Validar(doc.OuterXml) Then
                ' The signed XML is read back into a throwaway TEvento only to lift out its
                ' Signature. Serializing this object afterwards therefore yields infEvento plus
                ' the same signature.
                Me.Signature = CType(Util.Deserializar(New TEvento, doc.OuterXml), TEvento).Signature
                Return doc.OuterXml
            Else
                Throw New Exception("Erro ao gerar o XML de evento.")
            End If

        End Function

        ''' <summary>
        ''' Returns the schema check result for eventoCTe_v3.00.xsd; Assinar turns False into an
        ''' exception.
        ''' </summary>
        Private Function Validar(ByVal XML As String) As Boolean
            Dim oValidaXML As New BriviLio.ValorCTe.ValidaXML

            Return oValidaXML.Validar(XML, "eventoCTe_v3.00.xsd")

        End Function

        Public Function GetXML() As XmlDocument
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            Return Util.Serializar(Me, nsep)

        End Function

        ''' <summary>
        ''' Certificado is the certificate serial number and is passed with empty file and password.
        ''' The document is not revalidated here; the schema check happened when it was signed.
        ''' </summary>
        Public Function Enviar(ByVal Contingencia As Boolean, Certificado As String) As BriviLio.ValorCTe.XML.TRetEvento

            Try

                Dim cabec As New wsCteRecepcaoEvento.cteCabecMsg
                ' The service is always the one for TipoUF.MG, whatever cOrgao holds. TAmb.Item1
                ' maps to production and any other value to homologation.
                Dim soapRetorno As wsCteRecepcaoEvento.CteRecepcaoEventoSoap12Client = WS.RecepcaoEvento(TipoUF.MG, cabec, If(Me.infEvento.tpAmb = TAmb.Item1, TipoAmbiente.Producao, TipoAmbiente.Homologacao), Certificado, "", "", Contingencia)

                Dim doc As XmlDocument = Me.GetXML
                ' The signed document from GetXML is sent as is; it serializes the Signature
                ' copied in by Assinar.
                Dim retornoXmlCTe As XmlNode = soapRetorno.cteRecepcaoEvento(cabec, doc)

                Dim Retorno = New TRetEvento()
                Retorno = Util.Deserializar(Retorno, retornoXmlCTe.OuterXml)

                Return Retorno

            Catch ex As Exception

                Throw ex

            End Try
        End Function

        ''' <summary>
        ''' Upserts the sent event under its key with NoTipo 1, then writes it to a file. The file
        ''' is written whether or not the database step fails, and such a database error does not
        ''' reach the caller.
        ''' </summary>
        Public Sub SalvarCCeBanco(ByVal CnpjEmitente As String, ByVal CnpjDestinatario As String)
            Dim cnp As SqlClient.SqlConnection = Util.ObterConxao()
            Try
                cnp.Open()
                Dim sql As New StringBuilder
                ' The UPDATE runs only when a row with this key and NoTipo 1 exists, and the
                ' INSERT only when none does. Running again for the same key replaces the stored
                ' XML and CNPJs.
                sql.AppendLine("IF EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 1)")
                sql.AppendLine("UPDATE EventoNfe SET DsCnpjEmitente = @DsCnpjEmitente, DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario, DsXML = @DsXML WHERE DsChave = @DsChave and NoTipo = 1")
                sql.AppendLine("")
                sql.AppendLine("IF NOT EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 1)")
                sql.AppendLine("INSERT INTO EventoNfe (DsChave, NoTipo, DsCnpjEmitente, DsCnpjOuCPFDestinatario, DsXML) VALUES (@DsChave, 1, @DsCnpjEmitente, @DsCnpjOuCPFDestinatario, @DsXML)")

                Dim comando As New SqlCommand(sql.ToString, cnp)
                comando.Parameters.Add(New SqlParameter("@DsChave", Me.infEventoField.chCTe.Replace("CTe", "")))
                comando.Parameters.Add(New SqlParameter("@DsCnpjEmitente", CnpjEmitente))
                comando.Parameters.Add(New SqlParameter("@DsCnpjOuCPFDestinatario", CnpjDestinatario))
                ' The XML is stored as UTF-8 bytes, not as text.
                comando.Parameters.Add(New SqlParameter("@DsXML", System.Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
                comando.ExecuteNonQuery()

                ' The file name is the key followed by "CCe-env.xml" in the XmlCteDeContigencia
                ' folder under the common files path. An existing file with that name is
                ' overwritten.
                Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" + Me.infEventoField.chCTe.Replace("CTe", "") + "CCe-env.xml")
            Catch ex As Exception
                ' Any failure in opening, in the command or in the first save lands here and
                ' writes the same file. Only an error from this second write reaches the caller.
                Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" + Me.infEventoField.chCTe.Replace("CTe", "") + "CCe-env.xml")
            Finally
                ' Closes the connection only when it was opened, so a failure in Open still leaves
                ' the connection in a known state.
                If cnp.State <> ConnectionState.Closed Then
                    cnp.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reads a file as a return event, TRetEvento, not as this event type. A missing file or
        ''' malformed XML surfaces as an exception.
        ''' </summary>
        Public Shared Function LerArqvuivo(path As String) As TRetEvento
            Dim doc As String = System.IO.File.ReadAllText(path)
            Dim retEv = New TRetEvento()
            retEv = Util.Deserializar(retEv, doc)

            Return retEv
        End Function

        ''' <summary>
        ''' Writes the current serialization over any existing file at path. The folder must already
        ''' exist.
        ''' </summary>
        Public Sub Salvar(path As String)
            System.IO.File.WriteAllText(path, Me.GetXML.OuterXml())
        End Sub

        Public Property infEvento() As TEventoInfEvento
            Get
                Return Me.infEventoField
            End Get
            Set(value As TEventoInfEvento)
                Me.infEventoField = value
            End Set
        End Property

        ''' <summary>
        ''' The signature element lives in the XML-DSig namespace, separate from the CT-e default
        ''' namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> _
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set(value As SignatureType)
                Me.signatureField = value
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

    ''' <summary>
    ''' Root element inutCTe, a request to void a range of CT-e numbers. Like TEvento, it is signed
    ''' in its constructor, so fields changed afterwards are not covered by the signature.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte"), _
     System.Xml.Serialization.XmlRootAttribute("inutCTe", [Namespace]:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
    Public Class TInutCTe

        Private infInutField As TInutCTeInfInut

        Private signatureField As SignatureType

        Private versaoField As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The series and both range ends are integers. Ambiente is mapped to TAmb, and IdUF's
        ''' numeric value feeds both the Id and cUF.
        ''' </summary>
        Public Sub New(ByVal IdUF As TipoUF, ByVal CNPJ As String, ByVal Serie As Integer, ByVal Ambiente As TipoAmbiente, _
                               ByVal CertificadoSerialNumber As String, ByVal CTInicial As Integer, _
                               ByVal CTFinal As Integer, ByVal Justificativa As String)
            MyBase.New()

            versao = "3.00"
            Me.infInut = New TInutCTeInfInut
            ' Id is "ID" + cUF + two-digit year + CNPJ + model "57" + series padded to 3 + first
            ' and last number each padded to 9. For example, UF code 31 in 2024, series 1 and
            ' range 10 to 20 give "ID3124" & CNPJ & "57001000000010000000020", 43 characters. A
            ' series above 999 or numbers above nine digits are not cut, so the Id gets longer.
            Dim AnoAtual As String = DateTime.Now.ToString("yy")
            Me.infInut.Id = "ID" + CInt(IdUF).ToString + AnoAtual + CNPJ + "57" + Serie.ToString().PadLeft(3, "0") + CTInicial.ToString().PadLeft(9, "0") + CTFinal.ToString().PadLeft(9, "0")
            ' TipoAmbiente.Producao becomes TAmb.Item1 and every other value becomes TAmb.Item2.
            Me.infInut.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, TAmb.Item1, TAmb.Item2)
            Me.infInut.xServ = "INUTILIZAR"
            Me.infInut.cUF = CType(IdUF, Integer)
            ' The year comes from the local clock when the object is built, as two digits, not
            ' from the documents in the range; it is the same year placed in the Id above.
            Me.infInut.ano = AnoAtual
            Me.infInut.CNPJ = CNPJ
            ' The model is fixed to 57, the same "57" written into the Id.
            Me.infInut.mod = TModCT_Carga_OS.Item57
            Me.infInut.serie = Serie.ToString()
            Me.infInut.nCTIni = CTInicial.ToString()
            Me.infInut.nCTFin = CTFinal.ToString()
            Me.infInut.xJust = Justificativa

            ' Must be the last step: it serializes the fields filled above and signs infInut.
            Me.Assinar(CertificadoSerialNumber, "", "")
        End Sub

        ''' <summary>
        ''' UF, Ambiente and the certificate are given again here and are not taken from infInut, so
        ''' they should match the values used to build the request.
        ''' </summary>
        Public Function Enviar(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByVal CertificadoSerialNumber As String) As TRetInutCTe

            Try

                Dim cabec = New wsCteInutilizacao.cteCabecMsg
                ' The certificate is located by serial number alone, with empty file name and
                ' password.
                Dim soapRetorno As wsCteInutilizacao.CteInutilizacaoSoap12Client = WS.Inutiliza(UF, cabec, Ambiente, CertificadoSerialNumber, "", "", Contingencia)
                Dim doc As XmlDocument = Me.GetXML
                Dim ValidaXmlInut As New BriviLio.ValorCTe.ValidaXML
                ' The signed document is checked against inutCTe_v3.00.xsd once more right before
                ' sending.
                ValidaXmlInut.Validar(doc.OuterXml(), "inutCTe_v3.00.xsd")
                Dim retornoXmlCTe As XmlNode = soapRetorno.cteInutilizacaoCT(cabec, doc)
                Dim Retorno = New TRetInutCTe()
                Retorno = Util.Deserializar(Retorno, retornoXmlCTe.OuterXml)

                Return Retorno

            Catch ex As Exception
                ' Two specific messages about no listening endpoint, one for the event service and
                ' one for the voiding service, are replaced by a generic no-internet message. The
                ' new exception has no inner exception.
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hCTe.fazenda.mg.gov.br/CTe2/services/RecepcaoEvento capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") <> -1 Then
                    Throw New Exception("Erro de conexão com a internet 'Este computador esta sem acesso a Internet'")
                End If

                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hCTe.fazenda.mg.gov.br/CTe2/services/CTeInutilizacao2 capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") <> -1 Then
                    Throw New Exception("Erro de conexão com a internet 'Este computador esta sem acesso a Internet'")
                End If

                ' Any other error, including a failed schema check or a reply that cannot be
                ' deserialized, is passed on unchanged.
                Throw ex

            End Try
        End Function

        Public Function GetXML() As XmlDocument
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            Return Util.Serializar(Me, nsep)
        End Function

        ''' <summary>
        ''' Same steps as TEvento.Assinar, but it signs infInut and validates against
        ''' inutCTe_v3.00.xsd. A schema failure throws.
        ''' </summary>
        Private Function Assinar(ByVal SerialNumber As String, Optional ByVal FileNme As String = "", Optional ByVal Password As String = "") As String
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            Dim doc As XmlDocument = Util.Serializar(Me, nsep)

            ' The certificate is located from SerialNumber alone, since the constructor passes
            ' empty file and password.
            certificado.Assinar(doc, "infInut", certificado.GetCertificado(SerialNumber, FileNme, Password), "")

            Dim ValidaXmlInut As New BriviLio.ValorCTe.ValidaXML
            If ValidaXmlInut.Validar(doc.OuterXml(), "inutCTe_v3.00.xsd") Then
                ' Only the Signature is taken from the deserialized copy; infInut stays the one on
                ' this object.
                Me.Signature = CType(Util.Deserializar(New TInutCTe, doc.OuterXml), TInutCTe).Signature
                Return doc.OuterXml
            Else
                Throw New Exception("Erro ao gera a CTe.")
            End If

        End Function

        Public Property infInut() As TInutCTeInfInut
            Get
                Return Me.infInutField
            End Get
            Set(value As TInutCTeInfInut)
                Me.infInutField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> _
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set(value As SignatureType)
                Me.signatureField = value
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

    ''' <summary>
    ''' Pairs the event that was sent, eventoCTe, with the reply from the service, retEventoCTe. It
    ''' has no XmlRoot attribute, unlike the other root classes here.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte")> _
    Public Class TProcEvento

        Private eventoCTeField As TEvento

        Private retEventoCTeField As TRetEvento

        Private versaoField As String

        Private ipTransmissorField As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Same upsert pattern as SalvarCCeBanco, but with NoTipo 2 and the file suffix
        ''' "CCe-ret.xml". The key is taken from retEventoCTe.infEvento.
        ''' </summary>
        Public Sub SalvarBancoLocal(ByVal CnpjEmitente As String, ByVal CnpjDestinatario As String)
            Dim cnp As SqlClient.SqlConnection = Util.ObterConxao()
            Try
                cnp.Open()
                Dim sql As New StringBuilder
                ' NoTipo 2 keeps this pair apart from the sent event stored under NoTipo 1 for the
                ' same key, so both rows can exist.
                sql.AppendLine("IF EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 2)")
                sql.AppendLine("UPDATE EventoNfe SET DsCnpjEmitente = @DsCnpjEmitente, DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario, DsXML = @DsXML WHERE DsChave = @DsChave and NoTipo = 2")
                sql.AppendLine("")
                sql.AppendLine("IF NOT EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = 2)")
                sql.AppendLine("INSERT INTO EventoNfe (DsChave, NoTipo, DsCnpjEmitente, DsCnpjOuCPFDestinatario, DsXML) VALUES (@DsChave, 2, @DsCnpjEmitente, @DsCnpjOuCPFDestinatario, @DsXML)")

                Dim comando As New SqlCommand(sql.ToString, cnp)
                ' retEventoCTe and its infEvento must be set. Otherwise this line throws, the
                ' catch block builds the same path again, and that exception reaches the caller.
                comando.Parameters.Add(New SqlParameter("@DsChave", Me.retEventoCTe.infEvento.chCTe.Replace("CTe", "")))
                comando.Parameters.Add(New SqlParameter("@DsCnpjEmitente", CnpjEmitente))
                comando.Parameters.Add(New SqlParameter("@DsCnpjOuCPFDestinatario", CnpjDestinatario))
                comando.Parameters.Add(New SqlParameter("@DsXML", System.Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
                comando.ExecuteNonQuery()

                Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" + Me.retEventoCTe.infEvento.chCTe.Replace("CTe", "") + "CCe-ret.xml")
            Catch ex As Exception
                ' Any database failure is swallowed here, and only the file copy is written.
                Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" + Me.retEventoCTe.infEvento.chCTe.Replace("CTe", "") + "CCe-ret.xml")
            Finally
                If cnp.State <> ConnectionState.Closed Then
                    cnp.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reads a whole TProcEvento from a file, the reverse of Salvar. Errors in reading or
        ''' parsing propagate to the caller.
        ''' </summary>
        Public Shared Function LerArqvuivo(path As String) As TProcEvento
            Dim doc As String = System.IO.File.ReadAllText(path)
            Dim procEv = New TProcEvento()
            procEv = Util.Deserializar(procEv, doc)

            Return procEv
        End Function

        Public Sub Salvar(path As String)
            System.IO.File.WriteAllText(path, Me.GetXML.OuterXml())
        End Sub

        Public Function GetXML() As XmlDocument
            Dim nsep As New System.Xml.Serialization.XmlSerializerNamespaces()
            nsep.Add("", "http://www.portalfiscal.inf.br/cte")
            Return Util.Serializar(Me, nsep)
        End Function

        Public Property eventoCTe() As TEvento
            Get
                Return Me.eventoCTeField
            End Get
            Set(value As TEvento)
                Me.eventoCTeField = value
            End Set
        End Property

        Public Property retEventoCTe() As TRetEvento
            Get
                Return Me.retEventoCTeField
            End Get
            Set(value As TRetEvento)
                Me.retEventoCTeField = value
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

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ipTransmissor() As String
            Get
                Return Me.ipTransmissorField
            End Get
            Set(value As String)
                Me.ipTransmissorField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A nested type with no name of its own, serialized inside its parent element. Values are kept
    ''' as strings and not checked by the setters.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")> _
    Public Class aereoNatCarga

        Private xDimeField As String

        Private cInfManuField() As aereoNatCargaCInfManu

        Public Sub New()

        End Sub

        Public Property xDime() As String
            Get
                Return Me.xDimeField
            End Get
            Set(value As String)
                Me.xDimeField = value
            End Set
        End Property

        ''' <summary>
        ''' Each item becomes a repeated cInfManu element with no wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("cInfManu")> _
        Public Property cInfManu() As aereoNatCargaCInfManu()
            Get
                Return Me.cInfManuField
            End Get
            Set(value As aereoNatCargaCInfManu())
                Me.cInfManuField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A tariff group kept as three plain strings. vTar is not parsed, so its formatting is up to
    ''' the caller.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")> _
    Public Class aereoTarifa

        Private clField As String

        Private cTarField As String

        Private vTarField As String

        Public Sub New()

        End Sub

        Public Property CL() As String
            Get
                Return Me.clField
            End Get
            Set(value As String)
                Me.clField = value
            End Set
        End Property

        Public Property cTar() As String
            Get
                Return Me.cTarField
            End Get
            Set(value As String)
                Me.cTarField = value
            End Set
        End Property

        Public Property vTar() As String
            Get
                Return Me.vTarField
            End Get
            Set(value As String)
                Me.vTarField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dangerous-goods data: the text fields are plain strings, and infTotAP holds a nested group;
    ''' none of them are checked when set.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")> _
    Public Class aereoPeri

        Private nONUField As String

        Private qTotEmbField As String

        Private infTotAPField As aereoPeriInfTotAP

        Public Sub New()

        End Sub

        Public Property nONU() As String
            Get
                Return Me.nONUField
            End Get
            Set(value As String)
                Me.nONUField = value
            End Set
        End Property

        Public Property qTotEmb() As String
            Get
                Return Me.qTotEmbField
            End Get
            Set(value As String)
                Me.qTotEmbField = value
            End Set
        End Property

        Public Property infTotAP() As aereoPeriInfTotAP
            Get
                Return Me.infTotAPField
            End Get
            Set(value As aereoPeriInfTotAP)
                Me.infTotAPField = value
            End Set
        End Property
    End Class
End Namespace
