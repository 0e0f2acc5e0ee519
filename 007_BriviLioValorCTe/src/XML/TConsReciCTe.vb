' Builds a consReciCTe request for a batch receipt number, sends it to the receipt-return web
' service and turns the reply into a TRetConsReciCTe. The constructor stores two kinds of data:
' the serialized fields (nRec, tpAmb, versao) and XmlIgnore'd connection data (state, environment,
' certificate) that Enviar later hands to WS.RetRecepcao. An instance built with the parameterless
' constructor therefore has no connection data for Enviar. The save methods serialize the same
' request through GetXML and write it to a hosted Nfe table or a local CTe table, then to a
' contingency file named after the key. That file is also written when the database step throws.
Imports BriviLio.Valor.Comum

Imports System.Xml.Serialization

Namespace XML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.portalfiscal.inf.br/cte"), _
 System.Xml.Serialization.XmlRootAttribute("consReciCTe", Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
Public Class TConsReciCTe

    ''' <summary>
    ''' Private connection settings set only by the parameterized constructor and read only by
    ''' Enviar; they never appear in the XML.
    ''' </summary>
    <XmlIgnore()>
    Dim UF As TipoUF

    <XmlIgnore()>
    Dim Ambiente As TipoAmbiente

    <XmlIgnore()>
    Dim CertificadoSerialNumber As String

    <XmlIgnore()>
    Dim CertificadoFileNme As String

    <XmlIgnore()>
    Dim CertificadoPassword As String

    '''<remarks/>
    Public Property tpAmb() As TAmb

    '''<remarks/>
    Public Property nRec() As String

    '''<remarks/>
    <XmlAttributeAttribute()> _
    Public Property versao() As String


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ReciboLote As String, UF As TipoUF, Ambiente As TipoAmbiente, CertificadoSerialNumber As String, CertificadoFileNme As String, CertificadoPassword As String)

        Me.nRec = ReciboLote
        ' Maps TipoAmbiente.Producao to the TAmb value with underlying number 0 and every other
        ' environment to 1.
        Me.tpAmb = CType(If(Ambiente = TipoAmbiente.Producao, 0, 1), TAmb)
        ' The layout version is fixed here and written as the versao attribute.
        Me.versao = "3.00"

        Me.UF = UF
        Me.Ambiente = Ambiente
        Me.CertificadoSerialNumber = CertificadoSerialNumber
        Me.CertificadoFileNme = CertificadoFileNme
        Me.CertificadoPassword = CertificadoPassword


    End Sub

    Public Function Enviar(Contingencia As Boolean) As TRetConsReciCTe
        Try

            ' The same header object is given to the client factory and then to the service call.
            Dim CabecMsg As New wsCteRetRecepcao.cteCabecMsg

            Dim WSPortal As wsCteRetRecepcao.CteRetRecepcaoSoap12Client
            WSPortal = WS.RetRecepcao(UF, CabecMsg, Ambiente, CertificadoSerialNumber, CertificadoFileNme, CertificadoPassword, Contingencia)

            Dim TConsReciCTeXML As System.Xml.XmlDocument = Me.GetXML

            Dim vx As New ValidaXML

            Dim RetornoXML As System.Xml.XmlNode
            ' The request document is sent as-is; the reply node is what gets deserialized below.
            RetornoXML = WSPortal.cteRetRecepcao(CabecMsg, TConsReciCTeXML)

            Dim retConsReciCTe As New TRetConsReciCTe
            ' Deserializar receives an empty instance and the reply's outer XML, and its result
            ' replaces that instance.
            retConsReciCTe = Util.Deserializar(retConsReciCTe, RetornoXML.OuterXml)

            Return retConsReciCTe


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetXML() As System.Xml.XmlDocument

        Dim name As New XmlSerializerNamespaces()
        name.Add("", "http://www.portalfiscal.inf.br/cte")
        Return Util.Serializar(Me, name)

    End Function

    ''' <summary>
    ''' Upserts the serialized request into the hosted Nfe table under DsChave, then writes the
    ''' contingency file. Any exception in the database step is swallowed and the file is written
    ''' anyway.
    ''' </summary>
    Public Sub SalvarBancoHospedadoBriviLio(DsCnpjEmitente As String, DsCnpjOuCPFDestinatario As String, DsChave As String)

        Dim con As SqlClient.SqlConnection = Util.ObterConxao
        Try
            con.Open()
            'INICIO ATUALIZANDO O NOVO BANCO EM UTILIZAÇÃO
            If Not (My.Computer.Name.Length >= 8 AndAlso My.Computer.Name.Substring(0, 8) = "NBDEVLAB" AndAlso
             Not My.Computer.Name = "DESKTOP-DEVLAB1") OrElse
             My.Computer.Name = "DESKTOP-DEVLAB2" Then

                Dim sql As New Text.StringBuilder

                ' The batch runs as two guarded statements. If the key exists it is updated; after
                ' that the key exists, so the NOT EXISTS insert is skipped. A new key is inserted
                ' once, so each key ends up with one row.
                sql.AppendLine("IF EXISTS (SELECT * FROM Nfe WHERE DsChave =  @DsChave)")
                sql.AppendLine("UPDATE Nfe")
                sql.AppendLine("SET    DsCnpjEmitente = @DsCnpjEmitente")
                sql.AppendLine("      ,DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario")
                sql.AppendLine("      ,DsXML = @DsXML")
                sql.AppendLine("WHERE  DsChave = @DsChave")
                sql.AppendLine("")
                sql.AppendLine("IF NOT EXISTS (SELECT * FROM Nfe WHERE DsChave =  @DsChave)")
                sql.AppendLine("INSERT INTO Nfe")
                sql.AppendLine("       (DsChave")
                sql.AppendLine("       ,DsCnpjEmitente")
                sql.AppendLine("       ,DsCnpjOuCPFDestinatario")
                sql.AppendLine("       ,DsXML)")
                sql.AppendLine("VALUES")
                sql.AppendLine("       (@DsChave")
                sql.AppendLine("       ,@DsCnpjEmitente")
                sql.AppendLine("       ,@DsCnpjOuCPFDestinatario")
                sql.AppendLine("       ,@DsXML)")
                Dim cmdInsert As New SqlClient.SqlCommand(sql.ToString, con)
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsChave", DsChave))
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjEmitente", DsCnpjEmitente))
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjOuCPFDestinatario", DsCnpjOuCPFDestinatario))
                ' The XML is stored as UTF-8 bytes, which the cteProc readers write straight back
                ' to disk.
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
                cmdInsert.ExecuteNonQuery()

            Else
                'FIM ATUALIZADO O BANCO BANCO EM USO NO HOSPEDADO
            End If

            ' The file is written on success. The catch writes it again on failure, so a file
            ' exists either way unless the write itself fails, in which case that exception
            ' propagates.
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChave & ".xml")

        Catch ex As Exception
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChave & ".xml")
        Finally
            ' ConnectionState.Closed is 0, so any non-closed state converts to True and the
            ' connection is closed.
            If con.State Then con.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Uses the caller's connection without opening or closing it. If it is closed, ExecuteNonQuery
    ''' throws, the exception is caught, and only the file is written.
    ''' </summary>
    Public Sub SalvarBancoLocal(DsConexao As SqlClient.SqlConnection, CdPessoaUsuaria As Integer, CdTipoCTe As Integer, CdPessoaEmitente As Integer, NoCTe As Integer, DsChave As String)

        Dim con As SqlClient.SqlConnection = DsConexao
        Try

            Dim sql As New Text.StringBuilder

            ' This is an update only: when no row matches all four codes nothing changes, yet the
            ' file is still written.
            sql.AppendLine("UPDATE CTe")
            sql.AppendLine("SET    Ds_XML = @DsXML")
            sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
            sql.AppendLine("       AND  Cd_TipoCTe = @CdTipoCTe")
            sql.AppendLine("       AND  Cd_PessoaEmitente = @CdPessoaEmitente")
            sql.AppendLine("       AND  No_CTe = @NoCTe")

            Dim cmd As New SqlClient.SqlCommand(sql.ToString, con)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@CdPessoaUsuaria", CdPessoaUsuaria))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@CdTipoCTe", CdTipoCTe))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@CdPessoaEmitente", CdPessoaEmitente))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@NoCTe", NoCTe))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
            cmd.ExecuteNonQuery()

            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChave & ".xml")

        Catch ex As Exception
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChave & ".xml")
        End Try

    End Sub

    ''' <summary>
    ''' Reads a whole file and deserializes it as a cteProc, not as this request type.
    ''' </summary>
    Public Shared Function LerArqvuivo(path As String) As cteProc

        Dim Xml As String
        Xml = IO.File.ReadAllText(path)
        Dim retorno As New cteProc
        retorno = Util.Deserializar(retorno, Xml)

        Return retorno

    End Function

    ''' <summary>
    ''' The contingency folder must already exist, because WriteAllText does not create it; an
    ''' existing file is overwritten.
    ''' </summary>
    Public Sub Salvar(path As String)

        IO.File.WriteAllText(path, Me.GetXML.OuterXml)

    End Sub

End Class
End Namespace
