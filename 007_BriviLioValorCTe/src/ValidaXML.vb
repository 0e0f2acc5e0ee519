Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Validates a SEFAZ document against its CT-e schema (enviCTe_v3.00.xsd, cte_v3.00.xsd...). The
''' schema folder comes from the setting CAMINHO_SCHEMAS_CTE (default: Schemas\CTe beside the
''' program). The XSD files are SEFAZ's package and are installed there; when the named file is not
''' in the folder only the well-formedness of the XML is checked.
''' </summary>
Public Class ValidaXML

    Public Shared ReadOnly Property PastaSchemas As String
        Get
            Dim pasta As String = ConfigurationManager.AppSettings("CAMINHO_SCHEMAS_CTE")
            If String.IsNullOrEmpty(pasta) Then pasta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas", "CTe")
            Return pasta
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the XML is valid; otherwise throws with the schema messages.
    ''' </summary>
    Public Function Validar(ByVal Xml As String, ByVal Schema As String) As Boolean

        Dim arquivo As String = Path.Combine(PastaSchemas, Schema)
        Dim configuracao As New XmlReaderSettings()
        Dim erros As New Text.StringBuilder

        If File.Exists(arquivo) Then
            configuracao.ValidationType = ValidationType.Schema
            configuracao.Schemas.Add("http://www.portalfiscal.inf.br/cte", arquivo)
            AddHandler configuracao.ValidationEventHandler, Sub(s, e) erros.AppendLine(e.Message)
        End If

        Using leitor As XmlReader = XmlReader.Create(New StringReader(Xml), configuracao)
            While leitor.Read()
            End While
        End Using

        If erros.Length > 0 Then Throw New Exception("XML inválido para o schema " & Schema & ": " & erros.ToString())
        Return True

    End Function

End Class
