Imports BriviLio.ValorNFe.XML

Namespace Model
	''' <summary>
	''' Item da nota a ser transmitida
	''' </summary>
	''' <remarks></remarks>
	Public Class NFIten

		''' <summary>
		''' Ordem do item na nota fiscal
		''' </summary>
		''' <remarks></remarks>
		Property OrdemItem As Integer

		''' <summary>
		''' Codigo do item
		''' </summary>
		''' <remarks></remarks>
		Property cProd As String
		''' <summary>
		''' EAN do item
		''' </summary>
		''' <remarks></remarks>
		Property cEAN As String
		''' <summary>
		''' Descricao do item
		''' </summary>
		''' <remarks></remarks>
		Property xProd As String
		''' <summary>
		''' Kept as strings, so codes with leading zeros pass through unchanged; Nothing means the
		''' value was not supplied.
		''' </summary>
		Property cProdANP As String
		Property descANP As String
		''' <summary>
		''' Código NCM
		''' </summary>
		''' <remarks></remarks>
		Property NCM As String
		''' <summary>
		''' These are strings as well, so a number like a CNPJ keeps its leading zeros.
		''' </summary>
		Property indEscala As String
		Property CNPJFab As String
		Property cBenef As String
		''' <summary>
		''' Codigo CEST, conforme tabela espeficica Ver Ajuste SINIEF 25/09
		''' </summary>
		''' <remarks></remarks>
		Property CEST As String
		''' <summary>
		''' Classe de Enquadramento do IPI para Cigarros e Bebidas
		''' </summary>
		''' <remarks></remarks>
		Property EXTIPI As String
		''' <summary>
		''' Código Fiscal de Operações
		''' </summary>
		''' <remarks></remarks>
		Property CFOP As String
		''' <summary>
		''' Unidade de Comercialização
		''' </summary>
		''' <remarks></remarks>
		Property uCom As String
		''' <summary>
		''' Quantidade Comercial
		''' </summary>
		''' <remarks></remarks>
		Property qCom As Decimal
		''' <summary>
		''' Valor Unitário de Comercialização
		''' </summary>
		''' <remarks></remarks>
		Property vUnCom As Decimal
		''' <summary>
		''' Valor Total do Produto ou Serviço
		''' </summary>
		''' <remarks></remarks>
		Property vProd As Decimal
		''' <summary>
		''' The taxable unit fields are separate from the commercial ones and nothing copies between
		''' them. qTrib and vUnTrib are nullable while qCom and vUnCom are not, so unset taxable
		''' values stay Nothing rather than zero. vProd is not computed here either: with qCom 3 and
		''' vUnCom 2.50 the caller must set 7.50.
		''' </summary>
		Property cEANTrib As String
		''' <summary>
		''' Unidade Tributável
		''' </summary>
		''' <remarks></remarks>
		Property uTrib As String
		''' <summary>
		''' Quantidade Tributável
		''' </summary>
		''' <remarks></remarks>
		Property qTrib As Decimal?
		''' <summary>
		''' Valor Unitário de Tributação
		''' </summary>
		''' <remarks></remarks>
		Property vUnTrib As Decimal?
		''' <summary>
		''' Valor Total do Frete
		''' </summary>
		''' <remarks></remarks>
		Property vFrete As Decimal
		''' <summary>
		''' Valor Total do Seguro
		''' </summary>
		''' <remarks></remarks>
		Property vSeg As Decimal?
		''' <summary>
		''' Valor do Desconto
		''' </summary>
		''' <remarks></remarks>
		Property vDesc As Decimal?
		''' <summary>
		''' Outras despesas acessórias
		''' </summary>
		''' <remarks></remarks>
		Property vOutro As Decimal?
		''' <summary>
		''' Indica se valor do Item (vProd) entra no valor total da NF-e (vProd)
		''' </summary>
		''' <remarks></remarks>
		Property indTot As TNFeInfNFeDetProdIndTot
		''' <summary>
		''' Número do Documento de Importação
		''' </summary>
		''' <remarks></remarks>
		Property nDI As String
		''' <summary>
		''' Data de Registro da Declaração de Importação
		''' </summary>
		''' <remarks></remarks>
		Property dDI As DateTime?
		''' <summary>
		''' Local de desembaraço
		''' </summary>
		''' <remarks></remarks>
		Property xLocDesemb As String
		''' <summary>
		''' Sigla da UF onde ocorreu o Desembaraço Aduaneiro
		''' </summary>
		''' <remarks></remarks>
		Property UFDesemb As String
		''' <summary>
		''' Data do Desembaraço Aduaneiro
		''' </summary>
		''' <remarks></remarks>
		Property dDesemb As DateTime?
		''' <summary>
		''' Código do Exportador
		''' </summary>
		''' <remarks></remarks>
		Property cExportador As String
		''' <summary>
		''' Número da Adição
		''' </summary>
		''' <remarks></remarks>
		Property nAdicao As Short?
		''' <summary>
		''' Número sequencial do item na Adição
		''' </summary>
		''' <remarks></remarks>
		Property nSeqAdic As Short?
		''' <summary>
		''' Código do Fabricante estrangeiro
		''' </summary>
		''' <remarks></remarks>
		Property cFabricante As String
		''' <summary>
		''' Valor do desconto do item na DI
		''' </summary>
		''' <remarks></remarks>
		Property vDescDI As Decimal?
		''' <summary>
		''' Número do Pedido de Compra
		''' </summary>
		''' <remarks></remarks>
		Property xPed As String
		''' <summary>
		''' Número Item do Pedido de Compra
		''' </summary>
		''' <remarks></remarks>
		Property nItemPed As Short?
		''' <summary>
		''' Codigo do CST CSOSN do item de ICMS
		''' </summary>
		''' <remarks></remarks>
		Property ICMSCodigo As Short?
		''' <summary>
		''' Codes held as Short keep no leading zeros, so both "0" and "00" are stored as 0.
		''' </summary>
		Property ICMSorig As Short?
		Property ICMSCST As Short?
		Property AliquotaCreditoICMSSN As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property vBC As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property pICMS As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property pRedBC As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property pMVAST As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property pRedBCST As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property vICMSDeson As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property motDesICMS As String
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property vICMS As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property vBCST As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property pICMSST As Decimal?
		''' <summary>
		''' Variavel utilizada apenas para carregar os valores somente para serem consultado
		''' , não utilizar para construção do processamento do icms
		''' </summary>
		''' <remarks></remarks>
		Property vICMSST As Decimal?
		''' <summary>
		''' These ICMS fields carry the values used for building the tax group, unlike vBC through
		''' vICMSST above, which the comments mark as for consultation only. Setting one set does
		''' not fill the other.
		''' </summary>
		Property ICMSmodBC As Short?
		Property ICMSvBC As Decimal?
		Property ICMSpICMS As Decimal?
		Property ICMSpFCP As Decimal?
		Property ICMSvFCP As Decimal?
		Property ICMSvICMS As Decimal?
		Property ICMSmodBCST As Short?
		Property ICMSpMVAST As Decimal?
		Property ICMSpRedBCST As Decimal?
		Property ICMSvBCST As Decimal?
		Property ICMSpICMSST As Decimal?
		Property ICMSvICMSST As Decimal?
		Property ICMSpRedBC As Decimal?
		''' <summary>
		''' Held as Short? while motDesICMS above is a String; the two are independent and each must
		''' be set on its own.
		''' </summary>
		Property ICMSmotDesICMS As Short?
		Property ICMSvICMSDeson As Decimal?
		''' <summary>
		''' Carregar valor do respectivo campo 
		''' </summary>
		''' <remarks></remarks>
		Property ICMSvBCSTRet As Decimal?
		''' <summary>
		''' Carregar valor do respectivo campo 
		''' </summary>
		''' <remarks></remarks>
		Property ICMSvICMSSTRet As Decimal?
		''' <summary>
		''' Carregar valor do respectivo campo 
		''' </summary>
		''' <remarks></remarks>
		Property ICMSpBCOp As Decimal?
		''' <summary>
		''' Carregar valor do respectivo campo 
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFST As String
		''' <summary>
		''' IPICST is a String while the PIS and COFINS CST fields are Short?, so only the IPI code
		''' keeps its original text.
		''' </summary>
		Property IPICodigo As Short?
		Property IPIclEnq As String
		Property IPICNPJProd As String
		Property IPIcSelo As String
		Property IPIqSelo As Integer?
		Property IPIcEnq As Integer?
		Property IPICST As String
		''' <summary>
		''' Either the base and rate pair or the quantity and unit value pair below is filled,
		''' according to the kind of IPI. With a base of 1000.00 and a rate of 10 percent the tax
		''' would be 100.00.
		''' </summary>
		Property IPIvBC As Decimal?
		''' <summary>
		''' Aliquota ad valorem do IPI
		''' </summary>
		''' <remarks></remarks>
		Property IPIpIPI As Decimal?
		''' <summary>
		''' Quando o IPI é espécie não ad valorem
		''' </summary>
		''' <remarks></remarks>
		Property IPIqUnid As Decimal?
		''' <summary>
		''' Quando o IPI é espécie não ad valorem
		''' </summary>
		''' <remarks></remarks>
		Property IPIvUnid As Decimal?
		''' <summary>
		''' Stored as given; the class never computes it from the base and rate fields.
		''' </summary>
		Property IPIvIPI As Decimal?
		''' <summary>
		''' Valor da BC do Imposto de Importação
		''' </summary>
		''' <remarks></remarks>
		Property IIvBC As Decimal?
		''' <summary>
		''' Valor das despesas aduaneiras
		''' </summary>
		''' <remarks></remarks>
		Property IIvDespAdu As Decimal?
		''' <summary>
		''' Valor do Imposto de Importação
		''' </summary>
		''' <remarks></remarks>
		Property IIvII As Decimal?
		''' <summary>
		''' Valor do Imposto sobre Operações Financeiras
		''' </summary>
		''' <remarks></remarks>
		Property IIvIOF As Decimal?
		''' <summary>
		''' PIS uses either vBC with pPIS, or PISqBCProd with PISvAliqProd. With a quantity of 100
		''' and 0.05 per unit the tax would be 5.00, which must still be set in PISvPIS.
		''' </summary>
		Property PISCST As Short?
		Property PISvBC As Decimal?
		Property PISpPIS As Decimal?
		Property PISvPIS As Decimal?
		''' <summary>
		''' Quantidade Vendida
		''' </summary>
		''' <remarks></remarks>
		Property PISqBCProd As Decimal?
		''' <summary>
		''' Alíquota do PIS (em R$)
		''' </summary>
		''' <remarks></remarks>
		Property PISvAliqProd As Decimal?
		''' <summary>
		''' Same layout as PIS, and likewise the tax value is not computed from the other fields.
		''' </summary>
		Property COFINSCST As Short?
		Property COFINSvBC As Decimal?
		Property COFINSpCOFINS As Decimal?
		Property COFINSvCOFINS As Decimal?
		''' <summary>
		''' Quantidade Vendida
		''' </summary>
		''' <remarks></remarks>
		Property COFINSqBCProd As Decimal?
		''' <summary>
		''' Alíquota do COFINS (em R$)
		''' </summary>
		''' <remarks></remarks>
		Property COFINSvAliqProd As Decimal?
		''' <summary>
		''' cListServ is Short?, so values above 32767 cannot be held.
		''' </summary>
		Property ISSQNvBC As Decimal?
		Property ISSQNvAliq As Decimal?
		Property ISSQNvISSQN As Decimal?
		Property ISSQNcMunFG As Integer?
		Property ISSQNcListServ As Short?
		Property ISSQNcSitTrib As String
		''' <summary>
		''' Free text attached to the item; Nothing means it is absent.
		''' </summary>
		Property infAdProd As String
		''' <summary>
		''' Referência ao objeto pai
		''' </summary>
		''' <remarks></remarks>
		Property NFCapa As NFCapa
		''' <summary>
		''' Valor da BC do ICMS na UF de destino
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestvBCUFDest As Decimal?
		''' <summary>
		''' Percentual relativo ao Fundo de Combate à Pobreza (FCP) na UF de destino
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestpFCPUFDest As Decimal?
		''' <summary>
		''' Alíquota interna da UF de destino
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestpICMSUFDest As Decimal?
		''' <summary>
		''' Alíquota interestadual das UF envolvidas:
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestpICMSInter As Decimal?
		''' <summary>
		''' Percentual provisório de partilha do ICMS Interestadual
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestpICMSInterPart As Decimal?
		''' <summary>
		''' Valor do ICMS relativo ao Fundo de Combate à Pobreza (FCP) da UF de destino
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestvFCPUFDest As Decimal?
		''' <summary>
		''' Valor do ICMS Interestadual para a UF de destino
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestvICMSUFDest As Decimal?
		''' <summary>
		''' Valor do ICMS Interestadual para a UF do remetente
		''' </summary>
		''' <remarks></remarks>
		Property ICMSUFDestvICMSUFRemet As Decimal?

		''' <summary>
		''' The fuel supply fields are all nullable, so Nothing means the item has no such data.
		''' </summary>
		Property CdAbastecimento As Integer?
		''' <summary>
		''' c Numeração do Bico
		''' </summary>
		''' <remarks></remarks>
		Property nBico As Integer?
		''' <summary>
		''' d Numeração da Bomba
		''' </summary>
		''' <remarks></remarks>
		Property nBomba As Integer?
		''' <summary>
		''' f Numeração do Tanque
		''' </summary>
		''' <remarks></remarks>
		Property nTanque As Integer?
		''' <summary>
		''' g Valor do Encerrante no Início do abastecimento
		''' </summary>
		''' <remarks></remarks>
		Property vEncIni As Decimal?
		''' <summary>
		''' h Valor do Encerrante no final do abastecimento
		''' </summary>
		''' <remarks></remarks>
		Property vEncFin As Decimal?

		''' <summary>
		''' Descrição do modelo 
		''' </summary>
		''' <remarks></remarks>
		Property DsModeloNF As String
	End Class
End Namespace
