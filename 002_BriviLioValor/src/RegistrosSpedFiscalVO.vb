''' <summary>
''' SPED Fiscal C185 line: ICMS-ST restitution/complement per item of an invoice (SpedFiscalBP._geraRegistroC185Ate2020).
''' </summary>
Public Class RegistroC185VO

    ''' <summary>
    ''' NoItem and CdItem are integers, so an unset one reads as 0, which is also the value of
    ''' Constantes.CdInexistente.
    ''' </summary>
    Public Property NoItem As Integer
    Public Property CdItem As Integer
    ''' <summary>
    ''' This is a String, unlike CdCFOP, so a code with leading zeros keeps them.
    ''' </summary>
    Public Property DsCSTICMS As String
    Public Property CdCFOP As Integer
    Public Property DsMotivoRestComp As String
    ''' <summary>
    ''' QtItem and the unit values are Decimal, so amounts keep exact cents and an unset one reads
    ''' as 0D.
    ''' </summary>
    Public Property QtItem As Decimal
    Public Property DsUnidadeMedida As String
    Public Property VlUnitario As Decimal
    ''' <summary>
    ''' The class computes nothing: each unit value, including every ICMS-ST and FCP restitution or
    ''' complement value, is set on its own.
    ''' </summary>
    Public Property VlUnitSeICMSNormal As Decimal
    Public Property VlUnitMedioSeICMSNormal As Decimal
    Public Property VlUnitMedioICMSST As Decimal
    Public Property VlUnitFCPICMSST As Decimal
    Public Property VlUnitICMSSTRestitRessarcido As Decimal
    Public Property VlUnitFCPST As Decimal
    Public Property VlUnitICMSSTComplemento As Decimal
    Public Property VlUnitFCPSTComplemento As Decimal

End Class

''' <summary>
''' SPED Fiscal C197 line: an ICMS adjustment of an invoice, with its adjustment code and complementary text (SpedFiscalBP._geraRegistroC197).
''' </summary>
Public Class RegistroC197VO
    Inherits RegistroC197CofinsVO

    ''' <summary>
    ''' Adds the adjustment code and its text to the members inherited from RegistroC197CofinsVO.
    ''' Both are Nothing until set.
    ''' </summary>
    Public Property CdAjuste As String
    Public Property DsComplementar As String

End Class

''' <summary>
''' SPED Fiscal C420 source: the twenty totalizer slots of a Z reduction (type Tp, value Vl, rate Al) and its ICMS/ISS partial totals (SpedFiscalBP).
''' </summary>
Public Class RegistroC420VO

    ''' <summary>
    ''' Each slot is a triple of type, value and rate. There are exactly twenty fixed slots, T01 to
    ''' T20, and no list, so code that walks them has to name each property.
    ''' </summary>
    Public Property TpT01 As Integer
    Public Property VlT01 As Decimal
    Public Property AlT01 As Decimal
    Public Property TpT02 As Integer
    Public Property VlT02 As Decimal
    Public Property AlT02 As Decimal
    Public Property TpT03 As Integer
    Public Property VlT03 As Decimal
    Public Property AlT03 As Decimal
    Public Property TpT04 As Integer
    Public Property VlT04 As Decimal
    Public Property AlT04 As Decimal
    Public Property TpT05 As Integer
    Public Property VlT05 As Decimal
    Public Property AlT05 As Decimal
    Public Property TpT06 As Integer
    Public Property VlT06 As Decimal
    Public Property AlT06 As Decimal
    Public Property TpT07 As Integer
    Public Property VlT07 As Decimal
    Public Property AlT07 As Decimal
    Public Property TpT08 As Integer
    Public Property VlT08 As Decimal
    Public Property AlT08 As Decimal
    Public Property TpT09 As Integer
    Public Property VlT09 As Decimal
    Public Property AlT09 As Decimal
    Public Property TpT10 As Integer
    Public Property VlT10 As Decimal
    Public Property AlT10 As Decimal
    Public Property TpT11 As Integer
    Public Property VlT11 As Decimal
    Public Property AlT11 As Decimal
    Public Property TpT12 As Integer
    Public Property VlT12 As Decimal
    Public Property AlT12 As Decimal
    Public Property TpT13 As Integer
    Public Property VlT13 As Decimal
    Public Property AlT13 As Decimal
    Public Property TpT14 As Integer
    Public Property VlT14 As Decimal
    Public Property AlT14 As Decimal
    Public Property TpT15 As Integer
    Public Property VlT15 As Decimal
    Public Property AlT15 As Decimal
    Public Property TpT16 As Integer
    Public Property VlT16 As Decimal
    Public Property AlT16 As Decimal
    Public Property TpT17 As Integer
    Public Property VlT17 As Decimal
    Public Property AlT17 As Decimal
    Public Property TpT18 As Integer
    Public Property VlT18 As Decimal
    Public Property AlT18 As Decimal
    Public Property TpT19 As Integer
    Public Property VlT19 As Decimal
    Public Property AlT19 As Decimal
    Public Property TpT20 As Integer
    Public Property VlT20 As Decimal
    Public Property AlT20 As Decimal
    Public Property VlSubTribICMS As Decimal
    Public Property VlIsentasICMS As Decimal
    Public Property VlNaoIncidenciaICMS As Decimal
    Public Property VlSubTribISS As Decimal
    Public Property VlIsentasISS As Decimal
    Public Property VlNaoIncidenciaISS As Decimal
    ''' <summary>
    ''' VlDescontos and VlCancelamentos sit beside their ICMS and ISS parts, but the class holds no
    ''' rule between them. For example, VlDescontosICMS 10 and VlDescontosISS 5 still leave
    ''' VlDescontos at 0 unless it is set to 15.
    ''' </summary>
    Public Property VlDescontosICMS As Decimal
    Public Property VlDescontosISS As Decimal
    Public Property VlDescontos As Decimal
    Public Property VlCancelamentosICMS As Decimal
    Public Property VlCancelamentosISS As Decimal
    Public Property VlCancelamentos As Decimal

End Class

''' <summary>
''' SPED Fiscal C460 line: one fiscal coupon of a Z reduction (SpedFiscalBP._geraRegistroC460).
''' </summary>
Public Class RegistroC460VO

    ''' <summary>
    ''' IcExcluido starts as False, so a coupon counts as not excluded until this is set.
    ''' </summary>
    Public Property IcExcluido As Boolean
    Public Property NoCupomFiscal As Integer
    Public Property DtEmissao As Date
    Public Property VlVenda As Decimal
    ''' <summary>
    ''' The amounts taxed by PIS and by COFINS are kept apart from VlVenda, and each is set on its
    ''' own.
    ''' </summary>
    Public Property VlVendaTributadaPorPis As Decimal
    Public Property VlVendaTributadaPorCofins As Decimal
    ''' <summary>
    ''' One text field holds either a CPF or a CNPJ. ParaString.RetirarCaracteresNaoNumericos
    ''' returns only its digits, and String.Empty for Nothing.
    ''' </summary>
    Public Property CdCgcCpf As String
    Public Property NmPessoa As String

End Class

''' <summary>
''' SPED Fiscal C490 line: sales of a Z reduction totalled by CST, CFOP and ICMS rate (SpedFiscalBP._geraRegistroC490).
''' </summary>
Public Class RegistroC490VO

    Public Property TxIcms As Decimal
    ''' <summary>
    ''' This is a String despite its No prefix, so a code with leading zeros keeps them.
    ''' </summary>
    Public Property NoSitTributaria As String
    Public Property CdCfop As Integer
    Public Property VlVenda As Decimal
    Public Property VlBaseCalculoIcms As Decimal
    Public Property VlIcms As Decimal

End Class

''' <summary>
''' SPED C500 line: an incoming electricity, water or gas invoice (SpedFiscalBP._geraRegistroC500).
''' </summary>
Public Class RegistroC500VO

    ''' <summary>
    ''' CdFornecedor and NoEntrada are integers, so each reads as 0 when unset.
    ''' </summary>
    Public Property CdFornecedor As Integer
    Public Property NoEntrada As Integer
    Public Property DsModeloNF As String
    Public Property DsSerie As String
    ''' <summary>
    ''' CdSubSerie is a String here but an Integer in RegistroD500VO, so code shared by both records
    ''' has to convert it.
    ''' </summary>
    Public Property CdSubSerie As String
    Public Property NoNota As Integer
    ''' <summary>
    ''' An unset date reads as Date.MinValue, which is the same value as
    ''' Constantes.DtInicialInexistente.
    ''' </summary>
    Public Property DtEmissao As Date
    Public Property DtSaida As Date
    Public Property VlTotal As Decimal
    Public Property VlTotalConsumido As Decimal
    Public Property VlDesconto As Decimal
    Public Property VlNaoTributado As Decimal
    Public Property VlCobradoNomeTerceiros As Decimal
    Public Property VlOutrasDespesas As Decimal
    Public Property VlBasCalIcms As Decimal
    Public Property VlIcms As Decimal
    ''' <summary>
    ''' Only this record has the ICMS-ST base and value; RegistroD500VO has no ST fields.
    ''' </summary>
    Public Property VlBasCalIcmsST As Decimal
    Public Property VlIcmsST As Decimal
    Public Property VlPis As Decimal
    Public Property VlCofins As Decimal

End Class

''' <summary>
''' SPED D100 line: an incoming transport document (CT-e/CTRC) (SpedFiscalBP._geraRegistroD100).
''' </summary>
Public Class RegistroD100VO

    Public Property CdFornecedor As Integer
    ''' <summary>
    ''' CdModelo is an Integer, while the C500 and D500 records keep their model as the String
    ''' DsModeloNF.
    ''' </summary>
    Public Property CdModelo As Integer
    Public Property DsChaveCte As String
    Public Property DsSerie As String
    ''' <summary>
    ''' CdSubSerie is an Integer here, unlike in RegistroC500VO, and reads as 0 when unset, the
    ''' value of Constantes.CdInexistente.
    ''' </summary>
    Public Property CdSubSerie As Integer
    Public Property NoCtrc As Integer
    Public Property DtEmissaoCtrc As Date
    Public Property VlFrete As Decimal
    Public Property NoPagadorFrete As Integer
    Public Property VlBaseCalculoIcms As Decimal
    Public Property VlIcms As Decimal
    Public Property VlIsenta As Decimal
    Public Property VlOutras As Decimal
    ''' <summary>
    ''' The sender and receiver city codes are integers, so each reads as 0 when unset.
    ''' </summary>
    Public Property CdCidadeRemetente As Integer
    Public Property CdCidadeDestinatario As Integer
    Public Property CdTipoCtrc As Integer

End Class

''' <summary>
''' SPED D500 line: an incoming communication/telecommunication service invoice (SpedFiscalBP._geraRegistroD500).
''' </summary>
Public Class RegistroD500VO

    Public Property CdFornecedor As Integer
    Public Property NoEntrada As Integer
    Public Property DsModeloNF As String
    Public Property DsSerie As String
    ''' <summary>
    ''' This is an Integer, as in RegistroD100VO, and unlike the String in RegistroC500VO.
    ''' </summary>
    Public Property CdSubSerie As Integer
    Public Property NoNota As Integer
    Public Property DtEmissao As Date
    Public Property DtSaida As Date
    Public Property VlTotal As Decimal
    Public Property VlTotalConsumido As Decimal
    Public Property VlDesconto As Decimal
    Public Property VlNaoTributado As Decimal
    Public Property VlCobradoNomeTerceiros As Decimal
    Public Property VlOutrasDespesas As Decimal
    Public Property VlBasCalIcms As Decimal
    Public Property VlIcms As Decimal
    ''' <summary>
    ''' The members match RegistroC500VO up to VlBasCalIcms and VlIcms, then go straight to PIS and
    ''' COFINS with no ICMS-ST fields, so the two classes are not interchangeable.
    ''' </summary>
    Public Property VlPis As Decimal
    Public Property VlCofins As Decimal

End Class
