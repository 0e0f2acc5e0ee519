''' <summary>
''' Holds three values with no logic linking them: the Boolean starts False and the Integer and
''' Decimal start at 0, and setting the flag neither alters nor validates the quantity.
''' </summary>
Public Class ItemVendaTemRestricaoVO

    Private _noPermitido As Integer
    Private _icControlarQuantidade As Boolean
    Private _qtUnidadeDisponivel As Decimal

    Public Property NoPermitido As Integer
        Get
            Return _noPermitido
        End Get
        Set(value As Integer)
            _noPermitido = value
        End Set
    End Property

    Public Property IcControlarQuantidade As Boolean
        Get
            Return _icControlarQuantidade
        End Get
        Set(value As Boolean)
            _icControlarQuantidade = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal allows fractional quantities such as 2.5 to be stored exactly; negatives are not
    ''' rejected.
    ''' </summary>
    Public Property QtUnidadeDisponivel As Decimal
        Get
            Return _qtUnidadeDisponivel
        End Get
        Set(value As Decimal)
            _qtUnidadeDisponivel = value
        End Set
    End Property

End Class
