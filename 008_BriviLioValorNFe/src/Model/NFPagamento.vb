Namespace Model
	''' <summary>
	''' Tipos de Formas de Pagamento
	''' Utilizar mesmo grupo para indicar as diferentes Formas de Pagamento 
	''' Com os respectivos valores em caso de haver mais de uma.
	''' </summary>
	''' <remarks></remarks>
	Public Class NFPagamento

		''' <summary>
		''' Nothing gives the type's default value. For a value type that default is not an empty or
		''' absent state.
		''' </summary>
		Property tPag As XML.TNFeInfNFePagTPag = Nothing
		Property vPag As Decimal
		Property vlTroco As Decimal
		''' <summary>
		''' Each payment creates its own card object, so card is Nothing only if it is replaced.
		''' </summary>
		Property card As New NFPagamentoCartao

	End Class

	Public Class NFPagamentoCartao
		Property tpIntegra As String
		Property CNPJ As String
		Property tBand As XML.TNFeInfNFePagCardTBand
		Property cAut As String
	End Class

End Namespace
