''' <summary>
''' Counts per billing kind, each 0 until set. This class sits in BriviLio.Valor.Comum, not the .VO
''' sub-namespace, so callers import that namespace.
''' </summary>
Public Class QuantidadeFaturamentoVO
    ''' <summary>
    ''' Holds seven Integer counters with plain get/set access and no totaling member, so any sum
    ''' across them is computed by the caller.
    ''' </summary>
    Private _QtFaturamentoCupom As Integer
    Private _QtFaturamentoNfce As Integer
    Private _QtFaturamentoCartaFrete As Integer
    Private _QtFaturamentoCartaoCredito As Integer
    Private _QtFaturamentoVale As Integer
    Private _QtFaturamentoFidelidade As Integer
    ''' <summary>
    ''' _QtOutrasReceitas drops the Faturamento part of its siblings' names but is stored and read
    ''' the same way.
    ''' </summary>
    Private _QtOutrasReceitas As Integer

    ''' <summary>
    ''' The setters accept any Integer, negatives included. A caller counting with
    ''' QtFaturamentoCupom += 1 reads, adds and writes back in separate steps with no locking here,
    ''' so two threads doing it at once can lose a count.
    ''' </summary>
    Public Property QtFaturamentoCupom As Integer
        Get
            Return _QtFaturamentoCupom
        End Get
        Set(value As Integer)
            _QtFaturamentoCupom = value
        End Set
    End Property

    Public Property QtFaturamentoNfce As Integer
        Get
            Return _QtFaturamentoNfce
        End Get
        Set(value As Integer)
            _QtFaturamentoNfce = value
        End Set
    End Property

    Public Property QtFaturamentoCartaFrete As Integer
        Get
            Return _QtFaturamentoCartaFrete
        End Get
        Set(value As Integer)
            _QtFaturamentoCartaFrete = value
        End Set
    End Property

    Public Property QtFaturamentoCartaoCredito As Integer
        Get
            Return _QtFaturamentoCartaoCredito
        End Get
        Set(value As Integer)
            _QtFaturamentoCartaoCredito = value
        End Set
    End Property

    Public Property QtFaturamentoVale As Integer
        Get
            Return _QtFaturamentoVale
        End Get
        Set(value As Integer)
            _QtFaturamentoVale = value
        End Set
    End Property

    Public Property QtFaturamentoFidelidade As Integer
        Get
            Return _QtFaturamentoFidelidade
        End Get
        Set(value As Integer)
            _QtFaturamentoFidelidade = value
        End Set
    End Property

    Public Property QtOutrasReceitas As Integer
        Get
            Return _QtOutrasReceitas
        End Get
        Set(value As Integer)
            _QtOutrasReceitas = value
        End Set
    End Property

End Class
