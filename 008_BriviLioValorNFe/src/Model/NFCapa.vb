Imports BriviLio.ValorNFe.XML

Namespace Model
	''' <summary>
	''' Header of an invoice as the caller fills it: identification, emitter, recipient, transport,
	''' items, billing and payments. TNFe builds the infNFe group from it.
	''' </summary>
	Public Class NFCapa

		Property UF As Integer
		Property Sequencial As Integer
		Property NaturezaOpercao As String
		Property Modelo As String
		Property Serie As Integer
		Property NumeroNF As Integer
		Property cMunFG As String
		Property DataEmissao As DateTime
		Property DataSaidaEntrada As DateTime?
		Property TipoOperacao As TNFeInfNFeIdeTpNF
		Property TipoEmissao As TNFeInfNFeIdeTpEmis
		Property Ambiente As TipoAmbiente
		Property finNFe As TFinNFe
		Property indPres As TNFeInfNFeIdeIndPres
		Property JustificativaContingencia As String
		Property DataContingencia As DateTime?
		Property NFRef As NFRef()

		Property EmissorCNPJ As String
		Property EmissorRazaoSocial As String
		Property EmissorNomeFantasia As String
		Property EmissorInscricaoEstadual As String
		Property EmissorRegimeTributario As Integer
		Property EmissorLogradouro As String
		Property EmissorNumLogradouro As String
		Property EmissorBairro As String
		Property EmissorCodigoCidade As String
		Property EmissorCidade As String
		Property EmissorUF As String
		Property EmissorCEP As String
		Property EmissorFone As String

		Property DestCNPJ As String
		Property DestRazaoSocial As String
		Property DestInscricaoEstadual As String
		Property DestEmail As String
		Property DestLogradouro As String
		Property DestNumLogradouro As String
		Property DestComplemento As String
		Property DestBairro As String
		Property DestCodigoMunIBGE As String
		Property DestNomCid As String
		Property DestUF As String
		Property DestCEP As String
		Property DestFone As String

		Property CnpjOuCpfAutXML As String

		Property modFrete As TNFeInfNFeTranspModFrete
		Property TranspCNPJ As String
		Property TranspCPF As String
		Property TranspxNome As String
		Property TranspIE As String
		Property TranspxEnder As String
		Property TranspxMun As String
		Property TranspUF As String
		Property TranspVeicplaca As String
		Property TranspVeicUF As String
		Property TranspVeicRNTC As String
		Property TranspVolqVol As Integer?
		Property TranspVolesp As String
		Property TranspVolmarca As String
		Property TranspVolnVol As String
		Property TranspVolpesoL As Decimal?
		Property TranspVolpesoB As Decimal?

		Property DsInformacaoAdicional As String

		Property NFIten As List(Of NFIten)
		Property Fatura As NFCobranca
		Property Pagamento As List(Of NFPagamento)

		''' <summary>
		''' The 44-digit access key, built from the fields above each time it is read: cUF, AAMM of
		''' the emission, emitter CNPJ, model, series, number, emission type, Sequencial as cNF and
		''' the check digit.
		''' </summary>
		ReadOnly Property ChaveAcesso As String
			Get
				Return Util.GetChaveAcesso(UF, DataEmissao, EmissorCNPJ, Serie.ToString, NumeroNF.ToString, TipoEmissao, Sequencial, Modelo)
			End Get
		End Property

	End Class
End Namespace
