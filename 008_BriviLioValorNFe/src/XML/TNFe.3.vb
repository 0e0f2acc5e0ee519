' Builds, signs, serializes, stores and reloads an electronic invoice (NFe) that is mapped to XML
' through XmlSerializer. Helper functions turn billing and payment model objects into the
' serializable cobr and pag sections, formatting amounts as two-decimal strings. GetXML and
' Assinar both serialize with the portal fiscal namespace as the default namespace. Signing works
' on that serialized document, validates it against the v4.00 schema and copies the resulting
' signature back onto the object. Saving writes the XML to disk and to the NotaSaida table, while
' loading searches disk files, NotaSaida and the Nfe table in an order that depends on the invoice
' type.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports System.Security.Cryptography.Xml


Namespace XML
Partial Public Class TNFe

    Private infNFeField As TNFeInfNFe
    Private infNFeSuplField As TNFeInfNFeSupl
    ''' <summary>
    ''' Holds the XML-DSig signature, which serializes in the W3C xmldsig namespace instead of the
    ''' NFe namespace; Assinar fills it after a successful schema check.
    ''' </summary>
    Private signatureField As SignatureType

#Region " Propriedades "


    ''' <remarks/>
    Public Property infNFe() As TNFeInfNFe
        Get
            Return Me.infNFeField
        End Get
        Set(ByVal value As TNFeInfNFe)
            Me.infNFeField = value
        End Set
    End Property


    ''' <remarks/>
    Public Property infNFeSupl() As TNFeInfNFeSupl
        Get
            Return Me.infNFeSuplField
        End Get
        Set(ByVal value As TNFeInfNFeSupl)
            Me.infNFeSuplField = value
        End Set
    End Property


    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.w3.org/2000/09/xmldsig#")> _
    Public Property Signature() As SignatureType
        Get
            Return Me.signatureField
        End Get
        Set(ByVal value As SignatureType)
            Me.signatureField = value
        End Set
    End Property

#End Region

#Region " Funções "

    ''' <summary>
    ''' Maps the model's invoice and installment data onto the cobr section; an amount of 1234.5
    ''' becomes "1234.50", and -10 becomes "(10.00)" because of the negative section of the format.
    ''' </summary>
    Private Function AddicionaFaturas(ByVal Fat As BriviLio.ValorNFe.Model.NFCobranca) As TNFeInfNFeCobr

        ' Returns Nothing only when both parts are absent; an empty Duplicatas list with no Fatura
        ' still yields an empty cobr element.
        If IsNothing(Fat.Fatura) And IsNothing(Fat.Duplicatas) Then Return Nothing

        Dim Cobr As New TNFeInfNFeCobr
        If Not IsNothing(Fat.Fatura) Then
            ' Fatura 
            Cobr.fat = New TNFeInfNFeCobrFat
            Cobr.fat.nFat = Fat.Fatura.nFat
            Cobr.fat.vOrig = Fat.Fatura.vOrig.ToString("#0.00;(#0.00)")
            Cobr.fat.vDesc = Fat.Fatura.vDesc.ToString("#0.00;(#0.00)")
            Cobr.fat.vLiq = Fat.Fatura.vLiq.ToString("#0.00;(#0.00)")
        End If
        If Not IsNothing(Fat.Duplicatas) AndAlso Fat.Duplicatas.Count > 0 Then
            ' Duplicatas
            Cobr.dup = New TNFeInfNFeCobrDup(Fat.Duplicatas.Count - 1) {}
            For i As Integer = 0 To Fat.Duplicatas.Count - 1
                Cobr.dup(i) = New TNFeInfNFeCobrDup
                Cobr.dup(i).nDup = Fat.Duplicatas(i).nDup
                ' A default (unset) due date is skipped, leaving dVenc empty instead of emitting
                ' the minimum date; set dates use the ISO yyyy-MM-dd form.
                If Fat.Duplicatas(i).dVenc <> Nothing Then Cobr.dup(i).dVenc = Fat.Duplicatas(i).dVenc.ToString("yyyy-MM-dd")
                Cobr.dup(i).vDup = Fat.Duplicatas(i).vDup.ToString("#0.00;(#0.00)")
            Next
        End If

        Return Cobr
    End Function

    ''' <summary>
    ''' Builds the pag section from the payment list. Each entry is either a real payment or a
    ''' change (troco) record, and change records are summed rather than emitted as detPag entries.
    ''' </summary>
    Private Function AddicionaPagamentos(ByVal Pag As List(Of BriviLio.ValorNFe.Model.NFPagamento)) As TNFeInfNFePag

        If IsNothing(Pag) Then Return Nothing

        Dim lRetorno As New TNFeInfNFePag
        Dim nTotalTroco As Decimal
        ' The array has one slot per list entry, including change entries, whose slots are left as
        ' Nothing.
        lRetorno.detPag = New TNFeInfNFeDetPag(Pag.Count - 1) {}

        For i As Integer = 0 To Pag.Count - 1
            ' A negative vlTroco marks a change entry: its absolute value is added to the running
            ' total, so entries of -5 and -2.5 give vlTroco "7.50". The total is rewritten each
            ' time, so the last write holds the full sum.
            If Pag.Item(i).vlTroco < 0 Then
                nTotalTroco = nTotalTroco + (Pag.Item(i).vlTroco * -1)
                lRetorno.vlTroco = nTotalTroco.ToString("#0.00;(#0.00)")
            Else
                lRetorno.detPag(i) = New TNFeInfNFeDetPag
                lRetorno.detPag(i).tPag = Pag.Item(i).tPag
                lRetorno.detPag(i).vPag = Pag.Item(i).vPag.ToString("#0.00;(#0.00)")
                ' Card details are emitted only when a card object exists and carries a CNPJ;
                ' otherwise the payment has no card group.
                If Not IsNothing(Pag.Item(i).card) AndAlso Not IsNothing(Pag.Item(i).card.CNPJ) Then
                    lRetorno.detPag(i).card = New TNFeInfNFePagCard
                    lRetorno.detPag(i).card.tpIntegra = Pag.Item(i).card.tpIntegra
                    ' The CNPJ is trimmed before Util.TrataCaracters processes it.
                    lRetorno.detPag(i).card.CNPJ = Util.TrataCaracters(Pag.Item(i).card.CNPJ.Trim)
                    lRetorno.detPag(i).card.tBand = Pag.Item(i).card.tBand
                    lRetorno.detPag(i).card.cAut = Pag.Item(i).card.cAut
                End If
            End If
        Next

        Return lRetorno
    End Function


    ''' <summary>
    '''   Assina digitalmente a nfe usando o certificado A3
    ''' </summary>
    ''' <param name="FileNme">   Nome do Arquivo </param>
    ''' <param name="Password">  Senha </param>
    ''' <param name="SerialNumber">   Serial Number do certificado</param>
    ''' <returns>Um arquivo XML já assinado como uma string</returns>
    Private Function Assinar(ByVal SerialNumber As String, _
                             ByVal FileNme As String, _
                             ByVal Password As String) As String

        ' The empty prefix makes the NFe namespace the default xmlns, so the serialized elements
        ' carry no prefix; signing and schema validation both see this form.
        Dim ns As New XmlSerializerNamespaces()
        ns.Add("", "http://www.portalfiscal.inf.br/nfe")
        ' Signs the infNFe element in place inside Node using the certificate chosen by serial
        ' number, file and password.
        Dim Node As System.Xml.XmlDocument = Util.Serializar(Me, ns)

        ' Assina
        certificado.Assinar(Node, "infNFe", certificado.GetCertificado(SerialNumber, FileNme, Password), "")

        ' Valida contra o schema
        Dim Val As New BriviLio.ValorNFe.XML.ValidaXML
        ' Only a schema-valid document is kept. It is deserialized once more so the Signature
        ' produced in Node is copied onto this instance, and later GetXML calls then include it.
        If Val.Validar(Node.OuterXml, "nfe_v4.00.xsd") Then
            Me.Signature = CType(Util.Deserializar(New TNFe, Node.OuterXml), TNFe).Signature
            Return Node.OuterXml
        Else
            ' A schema failure discards the signed XML and leaves Signature unchanged.
            Throw New Exception("Erro ao gerar a NFe.")
        End If

    End Function


    ''' <summary>
    ''' Checks an XML string against the same v4.00 schema that Assinar uses.
    ''' </summary>
    Private Function Validar(ByVal XML As String) As Boolean

        Dim objValidaXML As New ValidaXML

        Return objValidaXML.Validar(XML, "nfe_v4.00.xsd")

    End Function

    ''' <summary>
    '''   Gera o XML a partir do Objeto
    ''' </summary>
    ''' <returns> Um arquivo XML como uma string</returns>
    Public Function GetXML() As System.Xml.XmlDocument

        ' Serializes the current state on every call, so any change to the object after signing
        ' appears in the returned document.
        Dim ns As New XmlSerializerNamespaces()
        ns.Add("", "http://www.portalfiscal.inf.br/nfe")
        Return Util.Serializar(Me, ns)

    End Function
    ''' <summary>
    '''    Salva o arquivo como xml. Primeiro no Modelo de Dados, depois se possivel pelo Caminho informado
    ''' </summary>
    ''' <param name="path"> O caminho e o nome do arquivo </param>
    Public Overloads Sub Salvar(ByVal path As String, ByRef DsConexao As SqlClient.SqlConnection, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)

        ' The file is written first and outside the Try, so a failure here propagates before the
        ' database is touched.
        IO.File.WriteAllText(path, Me.GetXML.OuterXml)

        ' The UPDATE expects DsConexao to be open already, since nothing here opens it; any
        ' failure in this block, including the call to the other overload, is caught and ignored.
        Try
            Dim cmd As New SqlClient.SqlCommand("UPDATE NotaSaida" & _
                                                vbCrLf & "SET    Ds_XML = @DsXML" & _
                                                vbCrLf & "WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria" & _
                                                vbCrLf & "       And Cd_TipoNF = @CdTipoNF" & _
                                                vbCrLf & "       And No_Nota = @NoNota", DsConexao)
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CdPessoaUsuaria", CdPessoaUsuaria))
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CdTipoNF", CdTipoNF))
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@NoNota", NoNota))
            ' The XML is stored as UTF-8 bytes, which matches the byte-array reads that
            ' LerArqvuivo performs on Ds_XML.
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DsXML", Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))

            cmd.ExecuteNonQuery()

            ' After the database update, the single-argument overload writes the file a second
            ' time, first making sure the common Xml310 folder exists.
            If Not path Is Nothing Then
                Salvar(path)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    '''   Salva o arquivo como xml
    ''' </summary>
    ''' <param name="path"> O caminho e o nome do arquivo </param>
    Public Overloads Sub Salvar(ByVal path As String)

        Try
            ' Creates the shared Xml310 folder under the common files root when it is missing.
            If Not Directory.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310") Then
                Directory.CreateDirectory(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310")
            End If

            ' The existence check is made on the Xml310 folder path, not on path; when the check
            ' fails, the XML goes to path.
            If Not File.Exists(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310") Then
                File.WriteAllText(path, Me.GetXML.OuterXml)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    '''   Lê um arquivo XML
    ''' </summary>
    ''' <param name="path"> O caminho do arquivo </param>
    ''' <remarks> Um objeto TNFe 
    ''' </remarks>
    Public Overloads Shared Function LerArqvuivo(ByVal path As String) As TNFe

        ' Reads the whole file as text and deserializes it into a new TNFe; read or parse errors
        ' reach the caller.
        Dim bReader As String = IO.File.ReadAllText(path)
        Return Util.Deserializar(New XML.TNFe, bReader)

    End Function

    ''' <summary>
    '''   Lê um arquivo Xml a partir do modelo de Dados ou caminho completo.
    ''' </summary>
    ''' <param name="path"> O caminho completo do arquivo em disco. </param>
    ''' <remarks>
    '''  Um objeto TNFe.  
    ''' </remarks>
    Public Overloads Shared Function LerArqvuivo(ByRef DsConexaoLocal As SqlClient.SqlConnection, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal ChaveAcesso As String, ByVal path As String) As TNFe

        ' The second connection from Util.ObterConxao is used only for the Nfe table lookup and is
        ' closed in Finally whether or not it was opened.
        Dim Conexao As SqlClient.SqlConnection = Util.ObterConxao
        Try
            ' Type 103 (entry notes) looks at the file on disk first; other types look in the
            ' database first and use the file only as a fallback.
            If CdTipoNF = 103 Then
                'Pra nota de entrada só pode buscar pelo caminho completo do arquivo. 
                If File.Exists(path) Then
                    Dim BytesXml As Byte() = File.ReadAllBytes(path)
                    If BytesXml IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, BytesXml)

                    ' Opens the caller's connection if needed and leaves it open afterwards, since
                    ' Finally closes only Conexao.
                    If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()
                    Dim SQL As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                    Dim Sqlcmd As New SqlClient.SqlCommand(SQL, DsConexaoLocal)
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_TipoNF", CdTipoNF))
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                    Dim XMLSql As Byte() = Nothing
                    ' ExecuteScalar returns Nothing when no row matches, and the cast then leaves
                    ' XMLSql as Nothing, so both a missing row and a DBNull column fall through to
                    ' the next source.
                    If Not IsDBNull(Sqlcmd.ExecuteScalar) Then XMLSql = CType(Sqlcmd.ExecuteScalar, Byte())
                    If XMLSql IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, XMLSql)

                    ' The second lookup searches the Nfe table by access key alone, without the
                    ' user or type filters.
                    Conexao.Open()
                    'Caso não tenha o registro na Nota Saida verifica se tem na NFe. 
                    Dim SQL2 As String = "select DsXML from Nfe where DsChave = @DsChave"
                    Dim cmd2 As New SqlClient.SqlCommand(SQL2, Conexao)
                    cmd2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DsChave", ChaveAcesso))
                    Dim XMLSql2 As Byte() = Nothing
                    If Not IsDBNull(cmd2.ExecuteScalar) Then XMLSql2 = CType(cmd2.ExecuteScalar, Byte())
                    If XMLSql2 IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, XMLSql2)

                    Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                Else
                    ' With no file on disk, the entry note is looked up in the same two tables in
                    ' the same order as above.
                    If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()
                    Dim SQL As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                    Dim Sqlcmd As New SqlClient.SqlCommand(SQL, DsConexaoLocal)
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_TipoNF", CdTipoNF))
                    Sqlcmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                    Dim XMLSql As Byte() = Nothing
                    If Not IsDBNull(Sqlcmd.ExecuteScalar) Then XMLSql = CType(Sqlcmd.ExecuteScalar, Byte())
                    If XMLSql IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, XMLSql)

                    Conexao.Open()
                    'Caso não tenha o registro na Nota Saida verifica se tem na NFe. 
                    Dim SQL2 As String = "select DsXML from Nfe where DsChave = @DsChave"
                    Dim cmd2 As New SqlClient.SqlCommand(SQL2, Conexao)
                    cmd2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DsChave", ChaveAcesso))
                    Dim XMLSql2 As Byte() = Nothing
                    If Not IsDBNull(cmd2.ExecuteScalar) Then XMLSql2 = CType(cmd2.ExecuteScalar, Byte())
                    If XMLSql2 IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, XMLSql2)

                    Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                End If
            Else

                If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()

                Dim SQL As String

                ' Non-entry notes match only rows with No_StatusNFe = 0, so rows with another
                ' status fall through to the file path.
                SQL = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe And No_StatusNFe = 0"

                Dim cmd As New SqlClient.SqlCommand(SQL, DsConexaoLocal)
                cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Cd_TipoNF", CdTipoNF))
                cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                Dim XMLSql As Byte() = Nothing
                If Not IsDBNull(cmd.ExecuteScalar) Then XMLSql = CType(cmd.ExecuteScalar, Byte())

                If XMLSql IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, XMLSql)

                ' Falls back to the given file path when the database holds no XML; both outcomes
                ' of the file check end with the same not-found message when nothing is returned.
                If File.Exists(path) Then
                    Dim BytesXml As Byte() = File.ReadAllBytes(path)
                    If BytesXml IsNot Nothing Then Return Util.Deserializar(New XML.TNFe, BytesXml)

                    Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                Else
                    Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                End If
            End If

        Catch ex As Exception
            ' Replaces one SQL Server connection-failure message (error 26) with a message about
            ' connectivity; every other exception is rethrown as is.
            If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            End If
            Throw ex
        Finally
            ' Closes only the helper connection; DsConexaoLocal stays under the caller's control.
            Conexao.Close()
        End Try

    End Function

#End Region

End Class
End Namespace
