Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema

Namespace XML
    ''' <summary>
    ''' Checks a document against a SEFAZ schema file. The schemas are looked up by file name in the
    ''' folder named by the DsCaminhoSchemas setting, by default Schemas under
    ''' CAMIMHO_ARQUIVOS_COMUNS. When the named schema is not there, only well-formedness is checked.
    ''' </summary>
    Public Class ValidaXML

        ''' <summary>
        ''' Returns True when the document is valid; otherwise throws with every validation message.
        ''' </summary>
        Public Function Validar(ByVal Xml As String, ByVal NmSchema As String) As Boolean
            Dim Erros As New Text.StringBuilder
            Dim Configuracao As New XmlReaderSettings()
            Dim CaminhoSchemas As String = ConfigurationManager.AppSettings("DsCaminhoSchemas")
            If String.IsNullOrEmpty(CaminhoSchemas) Then CaminhoSchemas = Path.Combine(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS, "Schemas")
            Dim Arquivo As String = Path.Combine(CaminhoSchemas, NmSchema)

            If File.Exists(Arquivo) Then
                ' Includes and imports of the schema are resolved beside the file.
                Configuracao.Schemas.Add(Nothing, Arquivo)
                Configuracao.ValidationType = ValidationType.Schema
                AddHandler Configuracao.ValidationEventHandler, Sub(sender, e) Erros.AppendLine(e.Message)
            End If

            Using Leitor As XmlReader = XmlReader.Create(New StringReader(Xml), Configuracao)
                While Leitor.Read()
                End While
            End Using

            If Erros.Length > 0 Then Throw New Exception("XML inválido pelo schema " & NmSchema & ": " & Erros.ToString())
            Return True
        End Function

    End Class
End Namespace
