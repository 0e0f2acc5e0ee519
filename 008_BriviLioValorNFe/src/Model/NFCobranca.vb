' Holds the billing data of a fiscal note: one invoice (Fat) with original, discount and net
' amounts, plus a list of installments (dup), each with a number, due date and amount. Every
' property simply stores and returns its backing field, with no validation or calculation.
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum.Text
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum.Validacao
Imports BriviLio.Valor.Comum

Namespace Model
	Public Class NFCobranca
		Private _fat As Fat
		''' <summary>
		''' Duplicatas returns Nothing until a list is assigned, so the list must be created before
		''' installments are added.
		''' </summary>
		Private _dub As List(Of dup)

		Property Fatura() As Fat
			Get
				Return Me._fat
			End Get
			Set(ByVal value As Fat)
				Me._fat = value
			End Set
		End Property
		Property Duplicatas As List(Of dup)
			Get
				Return Me._dub
			End Get
			Set(value As List(Of dup))
				Me._dub = value
			End Set
		End Property
	End Class

	Public Class Fat
		Private _nFat As String
		Private _vOrig As Decimal
		Private _vDesc As Decimal
		''' <summary>
		''' vLiq is never computed from vOrig and vDesc here; it holds whatever value is assigned.
		''' </summary>
		Private _vLiq As Decimal

		Property nFat As String
			Get
				Return Me._nFat
			End Get
			Set(value As String)
				Me._nFat = value
			End Set
		End Property
		Property vOrig As Decimal
			Get
				Return Me._vOrig
			End Get
			Set(value As Decimal)
				Me._vOrig = value
			End Set
		End Property
		Property vDesc As Decimal
			Get
				Return Me._vDesc
			End Get
			Set(value As Decimal)
				Me._vDesc = value
			End Set
		End Property
		Property vLiq As Decimal
			Get
				Return Me._vLiq
			End Get
			Set(value As Decimal)
				Me._vLiq = value
			End Set
		End Property
	End Class
	Public Class dup
		Private _nDup As String
		''' <summary>
		''' dVenc is a non-nullable DateTime, so an unset due date reads as DateTime.MinValue rather
		''' than empty.
		''' </summary>
		Private _dVenc As DateTime
		Private _vDup As Decimal

		Property nDup As String
			Get
				Return Me._nDup
			End Get
			Set(value As String)
				Me._nDup = value
			End Set
		End Property
		Property dVenc As DateTime
			Get
				Return Me._dVenc
			End Get
			Set(value As DateTime)
				Me._dVenc = value
			End Set
		End Property
		Property vDup As Decimal
			Get
				Return Me._vDup
			End Get
			Set(value As Decimal)
				Me._vDup = value
			End Set
		End Property
	End Class
End Namespace
