' Pairs a CT-e with its authorization protocol and moves that XML between a local CTe table, a
' hosted Nfe table and a contingency folder of files named after the access key. Writing goes
' through GetXML: SalvarBancoHospedadoBriviLio and SalvarBancoLocal store UTF-8 bytes in a table
' and then write the file, which is also written when the database step throws. Ler goes the other
' way and fills this instance from the local table. If the stored XML lacks the protocol, Ler
' falls back to the contingency file through LerArqvuivo. The shared BaixarXml and Salvar copy
' stored bytes straight to a path. The key is always the infCte Id with "CTe" removed.
Imports BriviLio.Valor.Comum
Imports System.IO
Imports System.Xml.Serialization

Namespace XML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.portalfiscal.inf.br/cte"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
Public Class cteProc

    '''<remarks/>
    Public Property CTe() As TCTe

    '''<remarks/>
    Public Property protCTe() As TProtCTe

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property versao() As String

    ''' <remarks/>
    <XmlAttributeAttribute()> _
    Public Property ipTransmissor() As String

    ''' <summary>
    ''' Uses the CT-e namespace unprefixed, matching the event and request classes.
    ''' </summary>
    Public Function GetXML() As System.Xml.XmlDocument

        Dim name As New XmlSerializerNamespaces()
        name.Add("", "http://www.portalfiscal.inf.br/cte")
        Return Util.Serializar(Me, name)

    End Function

    ''' <summary>
    ''' Copies the stored Ds_XML bytes for one user, type and key from the local table to a file.
    ''' The query runs on DsConexaoLocal, which is opened here when closed and left open for the
    ''' caller.
    ''' </summary>
    Public Shared Sub BaixarXml(ByRef DsConexaoLocal As SqlClient.SqlConnection, CdPessoaUsuaria As Integer, CdTipoCTe As Integer, ChaveAcesso As String, path As String)

        Dim con As SqlClient.SqlConnection = Util.ObterConxao
        Try

            If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()

            Dim sql As String
            sql = "select Ds_XML from CTe where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoCTe = @Cd_TipoCTe And Ds_ChaveCTe = @Ds_ChaveCTe"
            Dim cmd As New SqlClient.SqlCommand(sql, DsConexaoLocal)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Cd_TipoCTe", CdTipoCTe))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Ds_ChaveCTe", ChaveAcesso))

            Dim cteXml As Byte() = Nothing

            ' A NULL column leaves cteXml as Nothing, and a missing row makes ExecuteScalar return
            ' Nothing. Both cases reach the not-found exception below.
            If Not IsDBNull(cmd.ExecuteScalar) Then cteXml = cmd.ExecuteScalar

            If Not cteXml Is Nothing Then
                IO.File.WriteAllBytes(path, cteXml)
            Else
                Throw New Exception("Não foi encontrado Xml para nota de chave : " & ChaveAcesso)
            End If

        Catch ex As Exception
            ' Only this exact SQL network error text is replaced by a friendlier message; every
            ' other exception is rethrown unchanged.
            If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            Else
                Throw ex
            End If
        Finally
            con.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Copies XML for a key from the hosted Nfe table to path. If there is no row, it copies the
    ''' contingency file instead. If neither exists, nothing is written and no error is raised.
    ''' </summary>
    Public Shared Sub Salvar(ChaveAcesso As String, path As String)

        Dim con As SqlClient.SqlConnection = Util.ObterConxao
        Try
            con.Open()
            Dim sql As String
            sql = "select DsXML from Nfe where DsChave = @DsChave"
            Dim cmd As New SqlClient.SqlCommand(sql, con)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@DsChave", ChaveAcesso))
            Dim cteXml As Byte()
            ' A NULL DsXML comes back as DBNull, which cannot convert to Byte(), so it ends in the
            ' catch and is rethrown.
            cteXml = cmd.ExecuteScalar
            If Not cteXml Is Nothing Then
                IO.File.WriteAllBytes(path, cteXml)
            Else
                If IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & ChaveAcesso & ".xml") Then
                    Dim Xml As Byte()
                    Xml = IO.File.ReadAllBytes(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & ChaveAcesso & ".xml")
                    IO.File.WriteAllBytes(path, Xml)
                End If
            End If
        Catch ex As Exception
            If ex.Message = "Erro de rede ou específico à instância ao estabelecer conexão com o SQL Server. O servidor não foi encontrado ou não estava acessível. Verifique se o nome da instância está correto e se o SQL Server está configurado para permitir conexões remotas. (provider: SQL Network Interfaces, error: 26 - Erro ao Localizar Servidor/Instância Especificada)" Then
                Throw New Exception("Este computador esta sem internet ou o Servidor com o Ip '203.0.113.10' não esta respondendo")
            Else
                Throw ex
            End If
        Finally
            con.Close()
        End Try

    End Sub

    Public Shared Function LerArqvuivo(path As String) As cteProc

        Dim Xml As String
        Xml = IO.File.ReadAllText(path)
        Dim retorno As New cteProc
        retorno = Util.Deserializar(retorno, Xml)

        Return retorno

    End Function

    ''' <summary>
    ''' Creates the contingency folder when missing, so callers may pass any path inside it; an
    ''' existing file is overwritten.
    ''' </summary>
    Public Sub Salvar(path As String)

        If Not IO.Directory.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia") Then
            IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia")
        End If

        IO.File.WriteAllText(path, Me.GetXML.OuterXml)

    End Sub

    ''' <summary>
    ''' Upserts this CT-e into the hosted Nfe table keyed by its access key, then writes the
    ''' contingency file. Database failures fall back to the file write alone.
    ''' </summary>
    Public Sub SalvarBancoHospedadoBriviLio()

        Dim con As SqlClient.SqlConnection = Util.ObterConxao
        Try
            con.Open()
            'INICIO ATUALIZANDO O NOVO BANCO EM UTILIZAÇÃO
            If Not (My.Computer.Name.Length >= 8 AndAlso My.Computer.Name.Substring(0, 8) = "NBDEVLAB" AndAlso
             Not My.Computer.Name = "DESKTOP-DEVLAB1") OrElse
             My.Computer.Name = "DESKTOP-DEVLAB2" Then

                Dim sql As New Text.StringBuilder
                ' The update and the insert are each guarded, so one row per key remains after
                ' either path.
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
                ' Replace strips every "CTe" from the Id; for example, "CTe0001" becomes the key
                ' "0001".
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsChave", Me.CTe.infCte.Id.Replace("CTe", "")))
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjEmitente", Me.CTe.infCte.emit.CNPJ))
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjOuCPFDestinatario", Me.CTe.infCte.dest.Item))
                cmdInsert.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
                cmdInsert.ExecuteNonQuery()

            Else
                'FIM ATUALIZADO O BANCO BANCO EM USO NO HOSPEDADO
            End If

            ' If CTe or infCte is Nothing, this line throws. The catch then evaluates the same
            ' expression and throws again.
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me.CTe.infCte.Id.Replace("CTe", "") & ".xml")

        Catch ex As Exception
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me.CTe.infCte.Id.Replace("CTe", "") & ".xml")
        Finally
            ' A non-zero (non-closed) state converts to True, so only an open connection is
            ' closed.
            If con.State Then con.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Updates the stored XML in the caller's connection, which must already be open. It matches
    ''' only user and number, so every row sharing those two values receives this XML.
    ''' </summary>
    Public Sub SalvarBancoLocal(DsConexao As SqlClient.SqlConnection, CdPessoaUsuaria As Integer, NoCTe As Integer)

        Dim con As SqlClient.SqlConnection = DsConexao
        Try

            Dim sql As New Text.StringBuilder

            sql.AppendLine("UPDATE CTe")
            sql.AppendLine("SET    Ds_XML = @DsXML")
            sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
            sql.AppendLine("       And No_CTe = @NoCTe")

            Dim cmd As New SqlClient.SqlCommand(sql.ToString, con)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@CdPessoaUsuaria", CdPessoaUsuaria))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@NoCTe", NoCTe))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(Me.GetXML.OuterXml)))
            cmd.ExecuteNonQuery()

            ' The file is written after the update and again in the catch when the update fails.
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me.CTe.infCte.Id.Replace("CTe", "") & ".xml")

        Catch ex As Exception
            Me.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me.CTe.infCte.Id.Replace("CTe", "") & ".xml")
        End Try

    End Sub

    ''' <summary>
    ''' Loads CTe, protCTe and versao into this instance for one user, type and key. The stored XML
    ''' is preferred; the contingency file is used when the stored copy lacks a protocol.
    ''' </summary>
    Public Sub Ler(ByRef DsConexaoLocal As SqlClient.SqlConnection, CdPessoaUsuaria As Integer, CdTipoCTe As Integer, DsChaveCTe As String)

        Dim con As SqlClient.SqlConnection = Util.ObterConxao
        Try

            If DsConexaoLocal.State = ConnectionState.Closed Then DsConexaoLocal.Open()

            Dim proc As cteProc
            Dim sql As String
            ' Rows with a NULL Ds_XML are excluded, so ExecuteScalar returns Nothing for them just
            ' as for a missing key.
            sql = "select Ds_XML from Cte where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_TipoCTe = @Cd_TipoCTe And Ds_ChaveCTe = @Ds_ChaveCTe And Not Ds_XML Is NULL"
            Dim cmd As New SqlClient.SqlCommand(sql, DsConexaoLocal)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Cd_PessoaUsuaria", CdPessoaUsuaria))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Cd_TipoCTe", CdTipoCTe))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@Ds_ChaveCTe", DsChaveCTe))

            Dim cteXml As Byte() = cmd.ExecuteScalar
            Dim strCteXml As String = String.Empty
            If Not IsNothing(cteXml) Then strCteXml = Text.Encoding.UTF8.GetString(cteXml)
            ' The stored XML counts as having a protocol only if "<protCTe versao" appears after
            ' position 0. Example: a stored CT-e without protCTe uses "<key>.xml" from the
            ' contingency folder, and if that file is missing the exception below is thrown.
            If IsNothing(cteXml) OrElse Not strCteXml.IndexOf("<protCTe versao") > 0 Then
                If IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChaveCTe & ".xml") Then
                    proc = LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & DsChaveCTe & ".xml")
                Else
                    Throw New Exception("Não foi encontrar o  Xml da nota com a chave : " & DsChaveCTe)
                End If
            Else
                ' The stored bytes are deserialized into a new cteProc, which is then copied into
                ' this instance below.
                proc = Util.Deserializar(Me, cteXml)
            End If

            ' Only these three members are copied; ipTransmissor keeps whatever this instance
            ' already held.
            Me.CTe = proc.CTe
            Me.protCTe = proc.protCTe
            Me.versao = proc.versao

        Catch ex As Exception
            ' This specific deserialization error is reported as a missing-protocol message; any
            ' other exception is rethrown.
            If ex.Message = "Erro no documento XML (1, 40)." Then
                Throw New Exception("O Xml da nota está sem o protocolo erro : " & ex.Message)
            Else
                Throw ex
            End If
        Finally
            con.Close()
        End Try
    End Sub

End Class
End Namespace
