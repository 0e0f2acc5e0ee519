Imports System.Text
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports System.ServiceModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Web
Imports BriviLio.ValorCTe.XML

Public Class Util

    Private Shared Culture As Globalization.CultureInfo

    ''' <summary>
    ''' Serializa Objeto
    ''' </summary>
    Public Shared Function Serializar(oData As Object, [NameSpace] As XmlSerializerNamespaces) As XmlDocument

        Dim xmlTemp As XmlDocument = New XmlDocument 'variável onde é gravado a string XML

        '==================================================
        ' INICIALMENTE CRIA A STRING XML DO OBJETO
        '==================================================
        Dim tpOBJ As Type = oData.GetType

        ' CRIA OS OBJETOS QUE IRÃO SERIALIZAR/RECUPERAR A STRING XML
        Dim ms As New MemoryStream '-> variável do tipo memória, temporária na memória do computador
        Dim xs As XmlSerializer = New XmlSerializer(tpOBJ)
        Dim xsSettings As New XmlWriterSettings '-> classe responsável pelas configurações na escrita do XML
        xsSettings.Encoding = New UTF8Encoding(False) '-* configura o padrão de encoding

        ' SERIALIZA O OBJETO OData PARA O OBJETO ms -> cria o xml do objeto
        xs.Serialize(XmlWriter.Create(ms, xsSettings), oData, [NameSpace]) '-> classe XmlWriter não permite mudar encoding; XmlTextWriter permite mas possui bug que acrescenta caracteres extras

        ' TRANSFORMA O OBJETO ms (MemoryStream) EM UM TIPO String, MANTENDO O ENCODING
        Dim XmlData As String = xsSettings.Encoding.GetString(ms.ToArray())

        ' CARREGA A var. xmlTemp COM A String XML 
        xmlTemp.LoadXml(XmlData)

        Return xmlTemp

    End Function 'Serializar

    ''' <summary>
    ''' Serializa Objeto
    ''' </summary>
    Public Shared Function Serializar(oData As Object, Schema As XmlSchemaSet) As XmlDocument

        Dim xmlTemp As XmlDocument = New XmlDocument 'variável onde é gravado a string XML

        '==================================================
        ' INICIALMENTE CRIA A STRING XML DO OBJETO
        '==================================================
        Dim tpOBJ As Type = oData.GetType

        ' CRIA OS OBJETOS QUE IRÃO SERIALIZAR/RECUPERAR A STRING XML
        Dim ms As New MemoryStream '-> variável do tipo memória, temporária na memória do computador
        Dim xs As XmlSerializer = New XmlSerializer(tpOBJ)
        Dim xsSettings As New XmlWriterSettings '-> classe responsável pelas configurações na escrita do XML
        xsSettings.Encoding = New UTF8Encoding(False) '-* configura o padrão de encoding
        Dim [NameSpace] As New XmlSerializerNamespaces
        For Each xmlTmp As XmlSchema In Schema.Schemas
            [NameSpace] = xmlTmp.Namespaces
            Exit For
        Next

        ' SERIALIZA O OBJETO OData PARA O OBJETO ms -> cria o xml do objeto
        xs.Serialize(XmlWriter.Create(ms, xsSettings), oData, [NameSpace]) ' -> classe XmlWriter não permite mudar encoding; XmlTextWriter permite mas possui bug que acrescenta caracteres extras

        ' TRANSFORMA O OBJETO ms (MemoryStream) EM UM TIPO String, MANTENDO O ENCODING
        Dim XmlData As String = xsSettings.Encoding.GetString(ms.ToArray())

        ' CARREGA A var. xmlTemp COM A String XML 
        xmlTemp.LoadXml(XmlData)

        Return xmlTemp

    End Function 'Serializar

    ''' <summary>
    ''' Retorna um objeto desserializado do formato Xml
    ''' </summary>
    Public Shared Function Deserializar(oData As Object, Xml As String) As Object

        Try

            Dim tpOBJ As Type = oData.GetType

            Dim xsXML As System.Xml.Serialization.XmlSerializer = New XmlSerializer(tpOBJ)

            oData = xsXML.Deserialize(StringTOStream(Xml))

        Catch ex As Exception
            Throw ex
        End Try

        Return oData

    End Function

    ''' <summary>
    ''' Retorna um objeto desserializado no formato Stream
    ''' </summary>
    Public Shared Function Deserializar(oData As Object, Xml As Byte()) As Object

        Dim tpOBJ As Type = oData.GetType

        Dim xsXML As System.Xml.Serialization.XmlSerializer = New XmlSerializer(tpOBJ)

        oData = xsXML.Deserialize(New MemoryStream(Xml))

        Return oData

    End Function

    Public Shared Function StringTOStream(str As String) As Stream

        ' convert string to stream
        Dim encoding As New UTF8Encoding()
        Dim Bytes As Byte() = encoding.GetBytes(str)
        Dim stream As New MemoryStream(Bytes)
        Return stream

    End Function

    Public Shared Function TrataCaracters(Texto As String) As String
        If Texto = "CT-E EMITIDO EM AMBIENTE DE HOMOLOGACAO - SEM VALOR FISCAL" Then
            Return Texto
        Else
            If String.IsNullOrEmpty(Texto) Then
                Return Nothing
            Else

                If Texto.Trim <> String.Empty Then

                    Texto = Texto.Replace("&", "&amp;")
                    Texto = Texto.Replace("<", "&lt;")
                    Texto = Texto.Replace(">", "&gt;")
                    Texto = Texto.Replace(Chr(34), "&quot;")
                    Texto = Texto.Replace("'", "&#39;")
                    Texto = Texto.Replace("-", Chr(32))
                    Texto = Texto.Replace("/", "")
                    Texto = Texto.Replace(".", "")

                    Return RetiraAcentos(Texto.Trim)

                Else
                    Return Nothing
                End If

            End If

        End If

    End Function

    Public Shared Function RecuperaCaracters(Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then
            Return Nothing
        Else

            If Texto.Trim <> String.Empty Then

                Texto = Texto.Replace("&lt;", "<")
                Texto = Texto.Replace("&gt;", ">")
                Texto = Texto.Replace("&quot;", Chr(34))
                Texto = Texto.Replace("&#39;", "'")
                Texto = Texto.Replace("&amp;", "&")

                Return Texto.Trim
            Else
                Return Nothing
            End If

        End If

    End Function

    Public Shared Function RetiraAcentos(text As String) As String

        Dim sbReturn As New StringBuilder()
        Dim arrayText As Char() = text.Normalize(NormalizationForm.FormD).ToCharArray()
        For Each letter As Char In arrayText
            If CharUnicodeInfo.GetUnicodeCategory(letter) <> UnicodeCategory.NonSpacingMark Then
                sbReturn.Append(letter)
            End If
        Next

        Return sbReturn.ToString()
    End Function

    Public Shared Function ValidaCPF(CPF As String) As Boolean

        Dim Digito_Temp As String
        Dim Digito_Verificador As String

        Dim Soma As Integer
        Dim Resto As Integer
        Dim Multiplicador As Integer
        Dim i As Integer


        CPF = CPF.Trim.Replace(".", "").Replace("-", "")

        If CPF.Length > 11 Then

            If Convert.ToInt32(CPF.Substring(0, CPF.Length - 11)) <> 0 Then
                Return False
            End If

            CPF = CPF.Substring(CPF.Length - 11, 11)

        End If

        If CPF.Length < 11 OrElse CPF = New String(CPF(0), 11) Then
            Return False
        End If

        Digito_Temp = CPF.Substring(0, 9)

        Soma = 0
        Resto = 0
        Digito_Verificador = Nothing
        Multiplicador = 10

        For i = 0 To Digito_Temp.Length - 1

            Soma += Convert.ToInt32(Digito_Temp(i).ToString()) * Multiplicador
            Multiplicador -= 1

        Next

        If Soma Mod 11 < 2 Then Resto = 0 Else Resto = 11 - (Soma Mod 11)
        Digito_Verificador = Resto.ToString()

        Soma = 0
        Resto = 0
        Digito_Temp = Digito_Temp & Digito_Verificador

        Multiplicador = 11

        For i = 0 To Digito_Temp.Length - 1
            Soma += Convert.ToInt32(Digito_Temp(i).ToString()) * Multiplicador
            Multiplicador -= 1
        Next

        If Soma Mod 11 < 2 Then Resto = 0 Else Resto = 11 - (Soma Mod 11)

        Digito_Verificador = Digito_Verificador & Resto.ToString()

        If Digito_Verificador = CPF.Substring(9) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared ReadOnly Property GetRegionalizacao As Globalization.CultureInfo
        Get
            If IsNothing(Culture) Then
                Culture = New Globalization.CultureInfo("en-US")
            End If

            Culture.NumberFormat.NumberGroupSeparator = String.Empty
            Culture.NumberFormat.NumberDecimalDigits = 8

            Return Culture

        End Get

    End Property

    ''' <summary>
    ''' Retorna chave de acesso conforme regras da nfe
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetChaveAcesso(UF As Integer, DataEmissao As DateTime, CNPJ As String, Serie As String, NumenroNF As String, TipoEmissao As XML.TCTeInfCteIdeTpEmis, CodigoNumenro As Integer) As String

        Dim Chave As String

        Select Case TipoEmissao
            Case TCTeInfCteIdeTpEmis.Normal
                Chave = "1"
            Case TCTeInfCteIdeTpEmis.FSDA
                Chave = "5"
            Case TCTeInfCteIdeTpEmis.EPEC
                Chave = "4"
            Case TCTeInfCteIdeTpEmis.SVCRS
                Chave = "7"
            Case TCTeInfCteIdeTpEmis.SVCSP
                Chave = "8"
            Case Else
                Throw New System.Exception("Não foi implementado metodo para o Tipo Emissão : " + TipoEmissao.ToString())
        End Select

        Chave = UF.ToString() & DataEmissao.ToString("yyMM") & CNPJ & "57" & Serie.PadLeft(3, "0"c) & NumenroNF.PadLeft(9, "0"c) & Chave & CodigoNumenro.ToString.PadLeft(8, "0"c)

        Chave = Chave & Convert.ToString(DvBase11(Chave))

        Return Chave

    End Function

    ''' <summary>
    ''' Retorna o dígito verificador (módulo 11) da chave de acesso
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function DvBase11(Numero As String) As String
        Dim Digito As Integer
        Dim Soma As Integer

        Try
            Digito = 2
            Soma = 0

            For c As Integer = Numero.Length - 1 To 0 Step -1
                Soma += Int32.Parse(Numero(c).ToString()) * Digito
                Digito += 1
                If Digito > 9 Then Digito = 2
            Next c

            Soma = Soma Mod 11
            If Soma > 1 Then
                Return (11 - Soma).ToString()
            Else
                Return "0"
            End If

        Catch ex As Exception
            Throw New Exception("Erro na geração da chave de acesso." + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retorna dados da chave de acesso
    ''' </summary>
    Public Shared Function GetDadosChaveAcesso(ChaveAcesso As String) As DadosChaveAcesso

        Dim Dados As New DadosChaveAcesso

        Dados.UF = Convert.ToInt16(ChaveAcesso.Substring(0, 2))
        Dados.MesAno = ChaveAcesso.Substring(2, 4)
        Dados.CNPJ = ChaveAcesso.Substring(6, 14)
        Dados.Modelo = Convert.ToInt16(ChaveAcesso.Substring(20, 2))
        Dados.Serie = Convert.ToInt16(ChaveAcesso.Substring(22, 3))
        Dados.NumeroCTE = Convert.ToInt32(ChaveAcesso.Substring(25, 9))
        Dados.TipoEmissao = Convert.ToInt16(ChaveAcesso.Substring(34, 1))
        Dados.Sequencia = ChaveAcesso.Substring(35, 8)
        Dados.DigitoValidador = Convert.ToInt16(ChaveAcesso.Substring(43, 1))

        Return Dados

    End Function

    Public Class DadosChaveAcesso
        Public Property UF As Short
        Public Property MesAno As String
        Public Property CNPJ As String
        Public Property Modelo As Short
        Public Property Serie As Short
        Public Property NumeroCTE As Integer
        Public Property TipoEmissao As Short
        Public Property Sequencia As String
        Public Property DigitoValidador As Short
    End Class

    ''' <summary>
    ''' The hosted xmlNFe database: its connection string is the setting DsConexaoXmlNFe.
    ''' </summary>
    Public Shared Function ObterConxao() As SqlClient.SqlConnection
        Return New SqlClient.SqlConnection(If(System.Configuration.ConfigurationManager.AppSettings("DsConexaoXmlNFe"), "Server=203.0.113.10,1500;Database=xmlNFe;User Id=<usuario>;Password=<senha>"))
    End Function

End Class
