Namespace Model
	''' <summary>
	''' Kind of document an NFRef points at; TNFe picks the refNFe, refNF, refECF or refNFP group from it.
	''' </summary>
	Public Enum TipoDocumento
		NFe = 0
		NF = 1
		ECF = 2
		NFP = 3
		' Other names the callers use for the same kinds.
		_0_Eletronica = NFe
		_2_ECF = ECF
	End Enum
End Namespace
