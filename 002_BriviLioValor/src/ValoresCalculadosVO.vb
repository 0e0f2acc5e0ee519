''' <summary>
''' Plain data holder with one Boolean flag and eight Decimal auto-properties; it has no logic, so
''' each value is whatever callers assign.
''' </summary>
Public Class ValoresCalculadosVO
	''' <summary>
	''' Starts as False, and every Decimal property below starts at zero until assigned.
	''' </summary>
	Public Property IcTemItemComReducaoBaseCalculo() As Boolean
	Public Property VlBasCalIcms() As Decimal
	Public Property VlIcms() As Decimal
	Public Property VlBaseCalculoIcmsSt() As Decimal
	Public Property VlIcmsST() As Decimal
	Public Property VlIcmsSTAnterior() As Decimal
	Public Property VlTotProd() As Decimal
	Public Property VlIPI() As Decimal
	Public Property VlTotal() As Decimal

End Class
