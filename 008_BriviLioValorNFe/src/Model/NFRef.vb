Imports BriviLio.ValorNFe.XML

Namespace Model
	''' <summary>
	''' Holds the fields for several kinds of referenced document. Fields that do not apply stay
	''' Nothing or at their default.
	''' </summary>
	Public Class NFRef

		Property TipoDocumento As TipoDocumento

		''' <summary>
		''' Modelo do Documento Fiscal
		''' </summary>
		''' <remarks></remarks>
		Property ModECF As String

		Property nECF As String
		Property nCOO As String

		''' <summary>
		''' Código da UF do Emitente do Documento Fiscal
		''' </summary>
		''' <remarks></remarks>
		Property cUF As String

		''' <summary>
		''' Ano e Mês de emissão da NF-e (AAMM)
		''' referenciada
		''' </summary>
		''' <remarks></remarks>
		Property aAMM As String

		Property modNF As TNFeInfNFeIdeNFrefRefNFMod

		''' <summary>
		''' Kept as strings, so leading zeros are preserved as given.
		''' </summary>
		Property serie As String
		Property nNF As String
		Property CPFCNPJ As String
		Property ModNFP As TNFeInfNFeIdeNFrefRefNFPMod
		Property ChaveAcesso As String

		''' <summary>
		''' Inscrição Estadual
		''' </summary>
		''' <remarks></remarks>
		Property IE As String
	End Class
End Namespace
