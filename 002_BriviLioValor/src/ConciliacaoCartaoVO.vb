''' <summary>
''' Carries one record made of two Integer values and three Decimal sums, each held in a private
''' field behind a read/write property that stores and returns it unchanged, with no checks or
''' computed members.
''' </summary>
Public Class ConciliacaoCartaoVO
    Private _noPosicao As Integer
    Private _noDia As Integer

    ''' <summary>
    ''' These sums start at 0 until set, so a zero cannot be told apart from a value never assigned.
    ''' </summary>
    Private _vlSomaRecebimentoCartaoNosCaixa As Decimal
    Private _vlSomaFechamentoCartao As Decimal
    Private _vlSomaExtratoEletronico As Decimal

    ''' <summary>
    ''' Any Integer is accepted, including zero and negatives, because no range is enforced.
    ''' </summary>
    Public Property NoPosicao As Integer
        Get
            Return _noPosicao
        End Get
        Set(ByVal value As Integer)
            _noPosicao = value
        End Set
    End Property

    Public Property NoDia As Integer
        Get
            Return _noDia
        End Get
        Set(ByVal value As Integer)
            _noDia = value
        End Set
    End Property

    Public Property VlSomaRecebimentoCartaoNosCaixa As Decimal
        Get
            Return _vlSomaRecebimentoCartaoNosCaixa
        End Get
        Set(ByVal value As Decimal)
            _vlSomaRecebimentoCartaoNosCaixa = value
        End Set
    End Property


    Public Property VlSomaFechamentoCartao As Decimal
        Get
            Return _vlSomaFechamentoCartao
        End Get
        Set(ByVal value As Decimal)
            _vlSomaFechamentoCartao = value
        End Set

    End Property

    Public Property VlSomaExtratoEletronico As Decimal
        Get
            Return _vlSomaExtratoEletronico
        End Get
        Set(ByVal value As Decimal)
            _vlSomaExtratoEletronico = value
        End Set
    End Property

End Class
