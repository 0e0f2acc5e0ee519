Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' An NF-e event with its SEFAZ reply (procEventoNFe_v1.00), as the distribution service
    ''' (distDFeInt) returns it in a docZip.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace), XmlRoot("procEventoNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TProcEvento
        Property evento As TEvento
        Property retEvento As TRetEvento
        <XmlAttribute()> Property versao As String

        ''' <summary>
        ''' Keeps the whole document in the hosted EventoNfe table, one row per key and event type
        ''' (NoTipo is tpEvento, e.g. 110111 for a cancellation; the correction letters use 1 and 2),
        ''' with the event's author as DsCnpjEmitente.
        ''' </summary>
        Public Sub SalvarNoBanco()
            Dim Ns As New XmlSerializerNamespaces()
            Ns.Add("", NFeNamespace)
            GravarEventoNfe(evento.infEvento.chNFe, CInt(evento.infEvento.tpEvento), evento.infEvento.Item, "", Util.Serializar(Me, Ns).OuterXml)
        End Sub

        ''' <summary>
        ''' Upsert of one EventoNfe row by key and NoTipo, in the form TEnvEvento.SalvarCCeBanco uses.
        ''' </summary>
        Friend Shared Sub GravarEventoNfe(Chave As String, NoTipo As Integer, CnpjEmitente As String, CnpjDestinatario As String, Xml As String)
            Dim Con As SqlClient.SqlConnection = Util.ObterConxao()
            Try
                Con.Open()
                Dim Sql As New Text.StringBuilder
                Sql.AppendLine("IF EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = @NoTipo)")
                Sql.AppendLine("UPDATE EventoNfe SET DsCnpjEmitente = @DsCnpjEmitente, DsCnpjOuCPFDestinatario = @DsCnpjOuCPFDestinatario, DsXML = @DsXML WHERE DsChave = @DsChave and NoTipo = @NoTipo")
                Sql.AppendLine("")
                Sql.AppendLine("IF NOT EXISTS (SELECT * FROM EventoNfe WHERE DsChave =  @DsChave and NoTipo = @NoTipo)")
                Sql.AppendLine("INSERT INTO EventoNfe (DsChave, NoTipo, DsCnpjEmitente, DsCnpjOuCPFDestinatario, DsXML) VALUES (@DsChave, @NoTipo, @DsCnpjEmitente, @DsCnpjOuCPFDestinatario, @DsXML)")
                Dim Cmd As New SqlClient.SqlCommand(Sql.ToString, Con)
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsChave", Chave))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@NoTipo", NoTipo))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjEmitente", CnpjEmitente))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsCnpjOuCPFDestinatario", CnpjDestinatario))
                Cmd.Parameters.Add(New SqlClient.SqlParameter("@DsXML", Text.Encoding.UTF8.GetBytes(Xml)))
                Cmd.ExecuteNonQuery()
            Finally
                If Con.State <> ConnectionState.Closed Then Con.Close()
            End Try
        End Sub
    End Class
End Namespace
