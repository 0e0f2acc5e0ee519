''' <summary>
''' EFD Contribuicoes C500 line: the C500 invoice with its access key (SpedCofinsBP).
''' </summary>
Public Class RegistroC500CofinsVO
    Inherits RegistroC500VO

    Public Property DsChave As String

End Class

''' <summary>
''' EFD Contribuicoes D100 line: the D100 transport document with its accounting account (SpedCofinsBP).
''' </summary>
Public Class RegistroD100CofinsVO
    Inherits RegistroD100VO

    Public Property DsIdentificacaoContaContabilD100 As String

End Class

''' <summary>
''' EFD Contribuicoes D500 line: the same fields as the SPED Fiscal D500 (SpedCofinsBP).
''' </summary>
Public Class RegistroD500CofinsVO
    Inherits RegistroD500VO

End Class

''' <summary>
''' EFD Contribuicoes M105 source: PIS credit base by credit nature and incoming CST (SpedCofinsBP).
''' </summary>
Public Class RegistroM105CofinsVO

    Public Property CdNaturezaCredito As Integer
    Public Property NoCstEntrada As Integer
    Public Property VlBaseCalculo As Decimal

End Class

''' <summary>
''' EFD Contribuicoes M505 source: COFINS credit base by credit nature and incoming CST, same fields as M105 (SpedCofinsBP).
''' </summary>
Public Class RegistroM505CofinsVO
    Inherits RegistroM105CofinsVO

End Class

''' <summary>
''' EFD Contribuicoes M210 source: PIS contribution by outgoing CST (SpedCofinsBP).
''' </summary>
Public Class RegistroM210CofinsVO

    Public Property NoCstSaida As Integer
    Public Property VlReceitaBruta As Decimal
    Public Property VlBaseCalculo As Decimal
    Public Property VlPis As Decimal

End Class

''' <summary>
''' EFD Contribuicoes M610 source: COFINS contribution by outgoing CST (SpedCofinsBP).
''' </summary>
Public Class RegistroM610CofinsVO

    Public Property NoCstSaida As Integer
    Public Property VlReceitaBruta As Decimal
    Public Property VlBaseCalculo As Decimal
    Public Property VlCofins As Decimal

End Class

''' <summary>
''' EFD Contribuicoes M600 (COFINS contribution of the period); SpedCofinsBP._geraRegistroM600 reads its values straight from the reader.
''' </summary>
Public Class RegistroM600CofinsVO

End Class

''' <summary>
''' EFD Contribuicoes M400 source: PIS revenue not taxed, by outgoing CST (SpedCofinsBP).
''' </summary>
Public Class RegistroM400CofinsVO

    Public Property NoCstSaida As Integer
    Public Property VlTotal As Decimal

End Class

''' <summary>
''' EFD Contribuicoes M800 source: COFINS revenue not taxed, by outgoing CST, same fields as M400 (SpedCofinsBP).
''' </summary>
Public Class RegistroM800CofinsVO
    Inherits RegistroM400CofinsVO

End Class

''' <summary>
''' EFD Contribuicoes M410 source: PIS revenue not taxed, by revenue nature (SpedCofinsBP).
''' </summary>
Public Class RegistroM410CofinsVO

    Public Property NoNaturezaReceita As Integer
    Public Property VlTotal As Decimal

End Class

''' <summary>
''' EFD Contribuicoes M810 source: COFINS revenue not taxed, by revenue nature, same fields as M410 (SpedCofinsBP).
''' </summary>
Public Class RegistroM810CofinsVO
    Inherits RegistroM410CofinsVO

End Class
