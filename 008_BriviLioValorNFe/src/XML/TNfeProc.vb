' Wraps an NF-e and its authorization protocol as the nfeProc XML root, and moves that XML between
' memory, local files and SQL Server. The two-argument constructor pairs a note with its protocol
' after checking that their digest values match. GetXML serializes the pair, and each save method
' writes that output. Ler fills the current instance from the caller's connection or a contingency
' file. The shared LerArqvuivo and BaixarXml try the caller's NotaSaida table, the Nfe table
' reached through Util.ObterConxao and folders under CAMIMHO_ARQUIVOS_COMUNS, in an order that
' depends on CdTipoNF.
Imports System
Imports System.IO
Imports System.Xml.Schema
Imports System.ServiceModel
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.ValorNFe.XML
Namespace XML
''' <summary>
''' XML-serializable root element nfeProc in the NF-e namespace; XmlSerializer writes NFe and
''' protNFe as child elements under their property names and versao as an attribute, because of the
''' XmlAttribute on that property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.portalfiscal.inf.br/nfe"),  _
 System.Xml.Serialization.XmlRootAttribute("nfeProc", [Namespace]:="http://www.portalfiscal.inf.br/nfe", IsNullable:=false)>  _
Public Class TNfeProc
    
    ''' <summary>
    ''' The signed note; the constructor reads its SignedInfo digest, and the save methods read
    ''' infNFe.Id from it to build keys and file names.
    ''' </summary>
    Private nFeField As TNFe
    
    ''' <summary>
    ''' The authorization protocol; its infProt.digVal must match the note's digest unless the
    ''' rejection text in the constructor applies.
    ''' </summary>
    Private protNFeField As TProtNFe
    
    ''' <summary>
    ''' Layout version written as the versao attribute; the two-argument constructor sets it to
    ''' "4.00", and deserialization restores whatever the XML holds.
    ''' </summary>
    Private versaoField As String
    
    '''<remarks/>
    Public Property NFe() As TNFe
        Get
            Return Me.nFeField
        End Get
        Set
            Me.nFeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property protNFe() As TProtNFe
        Get
            Return Me.protNFeField
        End Get
        Set
            Me.protNFeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property versao() As String
        Get
            Return Me.versaoField
        End Get
        Set
            Me.versaoField = value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, and declaring the two-argument one
    ''' removes the implicit default, so this one must stay.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Builds a process document from a note and its protocol; a Nothing argument, or a note
    ''' without Signature, fails with NullReferenceException at the checks below.
    ''' </summary>
    Sub New(NF As TNFe, Protocolo As TProtNFe)
        Me.New()
        ' The digest check is skipped only when xMotivo equals this exact text; any other wording,
        ' including a difference in accents or spacing, goes through the check.
        If Protocolo.infProt.xMotivo <> "Rejeição: NF-e está denegada na base de dados da SEFAZ" Then
            ' Both byte arrays are turned into Base64 so their contents are compared as strings; a
            ' single differing byte changes the text and raises the exception, and nothing is
            ' assigned.
            If System.Convert.ToBase64String(NF.Signature.SignedInfo.Reference.DigestValue) <> Convert.ToBase64String(Protocolo.infProt.digVal) Then
                Throw New Exception("Digest value do protocolo não confere com o da NFe")
            End If
        End If
        Me.NFe = NF
        Me.protNFe = Protocolo
        versao = "4.00"
    End Sub

    ''' <summary>
    ''' Serializes this instance with Util.Serializar and returns the resulting XmlDocument; Salvar
    ''' and both database save methods take OuterXml from here.
    ''' </summary>
    Public Function GetXML() As XmlDocument
        Dim named As New XmlSerializerNamespaces()
        ' Mapping the empty prefix to the NF-e namespace makes the serializer write it as the
        ' default xmlns instead of inventing a prefix for every element.
        named.Add("", "http://www.portalfiscal.inf.br/nfe")
        Return Util.Serializar(Me, named)
    End Function


    ''' <summary>
    ''' Loads NFe, protNFe and versao into this instance for the given user, note type and access
    ''' key, first from NotaSaida.Ds_XML on the caller's connection and otherwise from the
    ''' contingency folder.
    ''' </summary>
    Public Sub Ler(ByRef DsConexaoLocal As SqlConnection, CdPessoaUsuaria As Integer, CdTipoNF As Integer, ChaveAcesso As String)
        Dim cn As SqlConnection = Util.ObterConxao()
        Try
            ' The caller's connection is opened on demand and left open afterwards; the caller
            ' keeps ownership of it.
            If DsConexaoLocal.State = ConnectionState.Closed Then
                DsConexaoLocal.Open()
            End If
            ' The IS NULL filter makes a NULL column look like no row, so ExecuteScalar returns
            ' Nothing instead of DBNull and the DirectCast below does not fail.
            Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe And Not Ds_XML Is NULL"
            Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
            sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
            sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
            sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
            Dim dsXml As Byte() = DirectCast(sqlCmd.ExecuteScalar(), Byte())
            Dim xmlConteudo As String = String.Empty
            If (Not dsXml Is Nothing) Then
                ' The decoded text is used only for the protocol marker test; deserialization
                ' below works on the raw bytes.
                xmlConteudo = System.Text.Encoding.UTF8.GetString(dsXml)
            End If
            Dim NfeProc As TNfeProc
            ' IndexOf returns -1 when the marker is absent and 0 when the text starts with it, and
            ' both count as missing; a stored document that begins with an XML declaration and
            ' carries protNFe later gives a positive index and is deserialized from the database.
            If (IsNothing(dsXml)) OrElse (xmlConteudo.IndexOf("<protNFe versao") <= 0) Then
                ' The fallback file is named after the access key alone, the same name the save
                ' methods use in XmlDeContingencia.
                If IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml") Then
                    NfeProc = LerArqvuivo(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml")

                Else
                    Throw New Exception("Não foi encontrar o  Xml da nota com a chave : " & ChaveAcesso)
                End If
            Else
                ' Util.Deserializar receives this instance as the target type and returns a new
                ' object, so its members are copied into Me below instead of replacing the
                ' instance.
                NfeProc = Util.Deserializar(Me, dsXml)
            End If


            Me.NFe = NfeProc.NFe
            Me.protNFe = NfeProc.protNFe
            Me.versao = NfeProc.versao
        Catch ex As Exception
            ' Only this exact deserializer message is rewritten to say the stored XML lacks the
            ' protocol; every other exception is rethrown unchanged in text.
            If (ex.Message = "Erro no documento XML (1, 40).") Then
                Throw New Exception("O Xml da nota está sem o protocolo erro : " & ex.Message)
            Else
                Throw ex
            End If

        Finally
            cn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Shared reader that returns a new TNfeProc. For CdTipoNF 103 the file at path comes first,
    ''' then NotaSaida on the caller's connection, then the Nfe table. For other types NotaSaida
    ''' comes first and the file at path comes second, and the Nfe table is not consulted.
    ''' </summary>
    Public Shared Function LerArqvuivo(ByRef DsConexaoLocal As SqlConnection, CdPessoaUsuaria As Integer, CdTipoNF As Integer, ChaveAcesso As String, path As String) As TNfeProc
        Dim cn As SqlConnection = Util.ObterConxao()
        Try


            ' With type 103 the local file wins over both databases when it exists.
            If CdTipoNF = 103 Then
                If File.Exists(path) Then
                    Dim XmlFile = File.ReadAllBytes(path)
                    If Not XmlFile Is Nothing Then
                        Return Util.Deserializar(New TNfeProc(), XmlFile)
                    Else
                        If DsConexaoLocal.State = ConnectionState.Closed Then
                            DsConexaoLocal.Open()
                        End If
                        Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                        Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
                        sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                        sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
                        sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                        Dim XmlFile2 As Byte() = Nothing
                        ' ExecuteScalar runs once to test for a NULL column and again to take the
                        ' bytes; when no row matches it returns Nothing, which passes the DBNull
                        ' test and casts to Nothing.
                        If Not IsDBNull(sqlCmd.ExecuteScalar) Then
                            XmlFile2 = DirectCast(sqlCmd.ExecuteScalar(), Byte())
                        End If

                        If Not XmlFile2 Is Nothing Then
                            Return Util.Deserializar(New TNfeProc(), XmlFile2)
                        Else
                            ' The second connection is opened only here, when the caller's table
                            ' had nothing, and the Nfe table is searched by access key alone, with
                            ' no user or type filter.
                            cn.Open()
                            Dim Query2 As String = "select DsXML from Nfe where DsChave = @DsChave"
                            Dim sqlCmd2 As New SqlCommand(Query2, cn)
                            sqlCmd2.Parameters.Add(New SqlParameter("@DsChave", ChaveAcesso))
                            Dim XmlFile3 As Byte() = Nothing
                            If Not IsDBNull(sqlCmd2.ExecuteScalar) Then
                                XmlFile3 = DirectCast(sqlCmd2.ExecuteScalar(), Byte())
                            End If

                            If Not XmlFile3 Is Nothing Then
                                Return Util.Deserializar(New TNfeProc(), XmlFile3)
                            Else
                                Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                            End If
                        End If
                    End If
                Else
                    ' Type 103 without a local file follows the same NotaSaida-then-Nfe order as
                    ' the branch above.
                    If DsConexaoLocal.State = ConnectionState.Closed Then
                        DsConexaoLocal.Open()
                    End If
                    Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                    Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
                    sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                    sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
                    sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                    Dim XmlFile2 As Byte() = Nothing
                    If Not IsDBNull(sqlCmd.ExecuteScalar) Then
                        XmlFile2 = DirectCast(sqlCmd.ExecuteScalar(), Byte())
                    End If


                    If Not XmlFile2 Is Nothing Then
                        Return Util.Deserializar(New TNfeProc(), XmlFile2)

                    Else
                        cn.Open()
                        Dim Query2 As String = "select DsXML from Nfe where DsChave = @DsChave"
                        Dim sqlCmd2 As New SqlCommand(Query2, cn)
                        sqlCmd2.Parameters.Add(New SqlParameter("@DsChave", ChaveAcesso))
                        Dim XmlFile3 As Byte() = Nothing
                        If Not IsDBNull(sqlCmd2.ExecuteScalar) Then
                            XmlFile3 = DirectCast(sqlCmd2.ExecuteScalar(), Byte())
                        End If

                        If Not XmlFile3 Is Nothing Then
                            Return Util.Deserializar(New TNfeProc(), XmlFile3)
                        Else
                            Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                        End If
                    End If
                End If
            Else

                ' For any type other than 103 the database copy wins and the file at path is only
                ' a fallback; when both are missing, the same not-found exception is raised.
                If DsConexaoLocal.State = ConnectionState.Closed Then
                    DsConexaoLocal.Open()
                End If
                Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
                sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
                sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                Dim XmlFile2 As Byte() = Nothing
                If Not IsDBNull(sqlCmd.ExecuteScalar) Then
                    XmlFile2 = DirectCast(sqlCmd.ExecuteScalar(), Byte())
                End If
                If Not XmlFile2 Is Nothing Then
                    Return Util.Deserializar(New TNfeProc(), XmlFile2)
                Else
                    If File.Exists(path) Then
                        Dim XmlFile = File.ReadAllBytes(path)
                        If Not XmlFile Is Nothing Then
                            Return Util.Deserializar(New TNfeProc(), XmlFile)
                        Else
                            Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                        End If
                    Else
                        Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Only the SQL Server "error 26" instance-not-found text is replaced with a
            ' connectivity message; every other exception is rethrown as it is.
            If (ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)") Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            End If
            Throw ex
        Finally
            cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the note's stored XML bytes to path without deserializing them, choosing the source
    ''' by CdTipoNF and raising the not-found exception when no source has it.
    ''' </summary>
    Public Shared Sub BaixarXml(ByRef DsConexaoLocal As SqlConnection, CdPessoaUsuaria As Integer, CdTipoNF As Integer, ChaveAcesso As String, path As String)
        Dim cn As SqlConnection = Util.ObterConxao()
        Try
            ' Types 3 and 103 look in the Nfe table first; every other type reads only NotaSaida
            ' on the caller's connection.
            If CdTipoNF = 3 OrElse CdTipoNF = 103 Then
                cn.Open()
                Dim Query2 As String = "select DsXML from Nfe where DsChave = @DsChave"
                Dim sqlCmd2 As New SqlCommand(Query2, cn)
                sqlCmd2.Parameters.Add(New SqlParameter("@DsChave", ChaveAcesso))
                Dim XmlFile3 As Byte() = Nothing
                ' Same double ExecuteScalar pattern: a NULL column leaves XmlFile3 as Nothing, and
                ' so does a missing row.
                If Not IsDBNull(sqlCmd2.ExecuteScalar) Then
                    XmlFile3 = DirectCast(sqlCmd2.ExecuteScalar(), Byte())
                End If

                If Not XmlFile3 Is Nothing Then
                    File.WriteAllBytes(path, XmlFile3)
                Else
                    ' Type 3 falls back only to the XmlDeManifestacaoNFe folder, the folder where
                    ' SalvarBancoHospedadoBriviLio puts type 3 copies, and fails if that file is
                    ' absent.
                    If CdTipoNF = 3 Then
                        If IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & ChaveAcesso & ".xml") Then
                            Dim ArquivoXmlDeManifestacaoN = IO.File.ReadAllBytes(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & ChaveAcesso & ".xml")
                            File.WriteAllBytes(path, ArquivoXmlDeManifestacaoN)
                        Else
                            Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                        End If
                    ElseIf IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml") Then
                        Dim ArquivoXml = IO.File.ReadAllBytes(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & ChaveAcesso & ".xml")
                        File.WriteAllBytes(path, ArquivoXml)
                    ElseIf CdTipoNF = 103 Then
                        If DsConexaoLocal.State = ConnectionState.Closed Then
                            DsConexaoLocal.Open()
                        End If
                        Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                        Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
                        sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                        sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
                        sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                        Dim XmlFile2 As Byte() = Nothing
                        If Not IsDBNull(sqlCmd.ExecuteScalar) Then
                            XmlFile2 = DirectCast(sqlCmd.ExecuteScalar(), Byte())
                        End If
                        If Not XmlFile2 Is Nothing Then
                            File.WriteAllBytes(path, XmlFile2)
                        Else
                            Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                        End If

                    End If
                End If


            Else
                ' Other types depend entirely on NotaSaida matching user, type and key; no file or
                ' Nfe fallback applies.
                If DsConexaoLocal.State = ConnectionState.Closed Then
                    DsConexaoLocal.Open()
                End If
                Dim Query As String = "select Ds_XML from NotaSaida where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoNF = @Cd_TipoNF And Ds_ChaveNfe = @Ds_ChaveNfe"
                Dim sqlCmd As New SqlCommand(Query, DsConexaoLocal)
                sqlCmd.Parameters.Add(New SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
                sqlCmd.Parameters.Add(New SqlParameter("@Cd_TipoNF", CdTipoNF))
                sqlCmd.Parameters.Add(New SqlParameter("@Ds_ChaveNfe", ChaveAcesso))
                Dim XmlFile2 As Byte() = Nothing
                If Not IsDBNull(sqlCmd.ExecuteScalar) Then
                    XmlFile2 = DirectCast(sqlCmd.ExecuteScalar(), Byte())
                End If
                If Not XmlFile2 Is Nothing Then
                    File.WriteAllBytes(path, XmlFile2)
                Else
                    Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
                End If
            End If
        Catch ex As Exception
            ' Same rewrite of the instance-not-found message as in LerArqvuivo; the Finally block
            ' closes only the connection this method obtained.
            If (ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)") Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            End If
            Throw ex
        Finally
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file as text and deserializes it through the string overload of
    ''' Util.Deserializar; a missing file raises the usual file exception.
    ''' </summary>
    Public Shared Function LerArqvuivo(path As String) As TNfeProc
        Dim texto = File.ReadAllText(path)
        Return Util.Deserializar(New TNfeProc(), texto)
    End Function
    ''' <summary>
    ''' Overwrites path with the serialized XML; File.WriteAllText writes it as UTF-8 without a byte
    ''' order mark.
    ''' </summary>
    Public Sub Salvar(path As String)
        File.WriteAllText(path, Me.GetXML().OuterXml)
    End Sub
    ''' <summary>
    ''' Stores this document in the Nfe table, only when Ambiente is production, and always keeps a
    ''' local file copy. The copy goes to XmlDeManifestacaoNFe for CdTipoNF 3 and to
    ''' XmlDeContingencia otherwise. Exceptions are caught, so the caller sees no failure from this
    ''' method.
    ''' </summary>
    Public Sub SalvarBancoHospedadoBriviLio(Ambiente As TipoAmbiente, CdTipoNF As Integer)
        Dim cn As SqlConnection = Util.ObterConxao()
        Try
            cn.Open()
            ' Outside production nothing is sent to the database, but the file copy below is still
            ' written.
            If Ambiente = TipoAmbiente.Producao Then
                Dim Query = New StringBuilder()
                ' The UPDATE runs first, so when the key exists the row is updated and the
                ' following NOT EXISTS test is false; reversing the two blocks would insert and
                ' then update the same row.
                Query.AppendLine("IF EXISTS (SELECT * FROM Nfe WHERE DsChave =  @DsChave)")
                Query.AppendLine("UPDATE Nfe")
                Query.AppendLine("SET    DsCnpjEmitente = @DsCnpjEmitente")
                Query.AppendLine("      ,DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario")
                Query.AppendLine("      ,DsXML = @DsXML")
                Query.AppendLine("      ,CdTipoNF = @CdTipoNF")
                Query.AppendLine("      ,DtEmissao = @DtEmissao")
                Query.AppendLine("WHERE  DsChave = @DsChave")
                Query.AppendLine("")
                Query.AppendLine("IF NOT EXISTS (SELECT * FROM Nfe WHERE DsChave =  @DsChave)")
                Query.AppendLine("INSERT INTO Nfe")
                Query.AppendLine("       (DsChave")
                Query.AppendLine("       ,DsCnpjEmitente")
                Query.AppendLine("       ,DsCnpjOuCPFDestinatario")
                Query.AppendLine("       ,DsXML")
                Query.AppendLine("       ,CdTipoNF")
                Query.AppendLine("       ,DtEmissao)")
                Query.AppendLine("VALUES")
                Query.AppendLine("       (@DsChave")
                Query.AppendLine("       ,@DsCnpjEmitente")
                Query.AppendLine("       ,@DsCnpjOuCPFDestinatario")
                Query.AppendLine("       ,@DsXML")
                Query.AppendLine("       ,@CdTipoNF")
                Query.AppendLine("       ,@DtEmissao)")
                Dim sqlCmd As New SqlCommand(Query.ToString(), cn)
                ' The key column holds the Id without the "NFe" text, so an Id made of "NFe" plus
                ' the access key stores just the key, the same form used in file names.
                sqlCmd.Parameters.Add(New SqlParameter("@DsChave", Me.NFe.infNFe.Id.Replace("NFe", "")))
                sqlCmd.Parameters.Add(New SqlParameter("@DsCnpjEmitente", Me.NFe.infNFe.emit.Item))
                ' A note without a recipient stores NULL instead of failing on dest.Item.
                If (Me.NFe.infNFe.dest IsNot Nothing) Then
                    sqlCmd.Parameters.Add(New SqlParameter("@DsCnpjOuCPFDestinatario", Me.NFe.infNFe.dest.Item))
                Else
                    sqlCmd.Parameters.Add(New SqlParameter("@DsCnpjOuCPFDestinatario", Convert.DBNull))
                End If

                sqlCmd.Parameters.Add(New SqlParameter("@DsXML", System.Text.Encoding.UTF8.GetBytes(Me.GetXML().OuterXml)))
                sqlCmd.Parameters.Add(New SqlParameter("@CdTipoNF", CdTipoNF))
                ' DtEmissao receives the local time of this save, not a date read from the note.
                sqlCmd.Parameters.Add(New SqlParameter("@DtEmissao", Now))
                sqlCmd.ExecuteNonQuery()
            End If
            ' An existing file with the same key is kept; the copy is written only once per key
            ' and folder.
            If CdTipoNF = 3 Then
                If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe") Then
                    IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe")
                End If
                If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                    Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
                End If
            Else
                If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia") Then
                    IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia")
                End If
                If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                    Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
                End If
            End If
        Catch ex As Exception
            ' On any failure, including a database error, the same file copy is attempted, and the
            ' exception is then discarded.
            If CdTipoNF = 3 Then
                If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe") Then
                    IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe")
                End If
                If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                    Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeManifestacaoNFe\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
                End If
            Else
                If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia") Then
                    IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia")
                End If
                If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                    Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
                End If
            End If
        Finally
            ' Closes only an opened connection, since the failure may have happened before or
            ' during Open.
            If Not cn.State = ConnectionState.Closed Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes the serialized XML into NotaSaida.Ds_XML of the row matching user, type and note
    ''' number on the caller's connection, then keeps a contingency file copy.
    ''' </summary>
    Public Sub SalvarNotaSaidaBancoLocal(ByRef DsConexao As SqlConnection, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        ' The caller's connection is used as given and never opened here, so it must already be
        ' open; otherwise ExecuteNonQuery throws and only the file copy is made.
        Dim cn As SqlConnection = DsConexao
        Try
            Dim Query = New StringBuilder()
            Query.AppendLine("UPDATE NotaSaida")
            Query.AppendLine("SET    Ds_XML = @DsXML")
            Query.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Query.AppendLine("       And Cd_TipoNF = @CdTipoNF")
            Query.AppendLine("       And No_Nota = @NoNota")
            Dim sqlCmd As New SqlCommand(Query.ToString(), cn)
            sqlCmd.Parameters.Add(New SqlParameter("@CdPessoaUsuaria", CdPessoaUsuaria))
            sqlCmd.Parameters.Add(New SqlParameter("@CdTipoNF", CdTipoNF))
            sqlCmd.Parameters.Add(New SqlParameter("@NoNota", NoNota))
            sqlCmd.Parameters.Add(New SqlParameter("@DsXML", System.Text.Encoding.UTF8.GetBytes(Me.GetXML().OuterXml)))
            ' A zero row count is not treated as an error; the contingency file is written either
            ' way.
            Dim result = sqlCmd.ExecuteNonQuery()
            If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia") Then
                IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia")
            End If
            If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
            End If
        Catch ex As Exception
            ' Failures are absorbed after trying the same file copy, so the caller cannot tell
            ' whether the database update happened.
            If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia") Then
                IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia")
            End If
            If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml") Then
                Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.NFe.infNFe.Id.Replace("NFe", "") & ".xml")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Saves a timestamped copy in XmlDeRetorno, so repeated calls for one key create separate
    ''' files instead of being skipped.
    ''' </summary>
    Public Sub SalvarXmlDeRetorno()
        Try
            If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno") Then
                IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno")
            End If
            ' The format "yyy" still prints the full four-digit year, so the suffix after the key
            ' and underscore is a 14-digit stamp down to the second; the exists test only skips a
            ' second save within the same second.
            If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno\" & Me.NFe.infNFe.Id.Replace("NFe", "") & "_" & DateTime.Now.ToString("yyyMMddHHmmss") & ".xml") Then
                Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno\" & Me.NFe.infNFe.Id.Replace("NFe", "") & "_" & DateTime.Now.ToString("yyyMMddHHmmss") & ".xml")
            End If
        Catch ex As Exception
            ' The catch block repeats the same directory and file steps and then swallows any
            ' second failure's cause; an exception raised inside it still propagates.
            If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno") Then
                IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno")
            End If
            If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno\" & Me.NFe.infNFe.Id.Replace("NFe", "") & "_" & DateTime.Now.ToString("yyyMMddHHmmss") & ".xml") Then
                Me.Salvar(CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeRetorno\" & Me.NFe.infNFe.Id.Replace("NFe", "") & "_" & DateTime.Now.ToString("yyyMMddHHmmss") & ".xml")
            End If
        End Try
    End Sub
End Class
End Namespace
