''' <summary>
''' Mutable record that pairs an employee code and name with two count-and-value pairs, one for the
''' marked case and one for the not-marked case. The class only stores values, so any grouping or
''' totalling comes from the code that fills it. Counts are Integer and amounts are Decimal, and
''' unset members stay at zero or Nothing.
''' </summary>
Public Class AbastecimentoAgrupadoPorFuncionarioVO

    Private _cdFuncionarioAbasteceu As Integer
    ''' <summary>
    ''' This field's name has two leading underscores. NmFuncionarioAbasteceu is the only member
    ''' that reads or writes it.
    ''' </summary>
    Private __nmFuncionarioAbasteceu As String
    Private _qtNaoMarcado As Integer
    Private _vlNaoMarcado As Decimal
    Private _qtMarcado As Integer
    Private _vlMarcado As Decimal

    Public Property CdFuncionarioAbasteceu() As Integer
        Get
            Return _cdFuncionarioAbasteceu
        End Get
        Set(value As Integer)
            _cdFuncionarioAbasteceu = value
        End Set
    End Property

    Public Property NmFuncionarioAbasteceu() As String
        Get
            Return __nmFuncionarioAbasteceu
        End Get
        Set(value As String)
            __nmFuncionarioAbasteceu = value
        End Set
    End Property

    Public Property QtNaoMarcado() As Integer
        Get
            Return _qtNaoMarcado
        End Get
        Set(value As Integer)
            _qtNaoMarcado = value
        End Set
    End Property

    Public Property VlNaoMarcado() As Decimal
        Get
            Return _vlNaoMarcado
        End Get
        Set(value As Decimal)
            _vlNaoMarcado = value
        End Set
    End Property

    Public Property QtMarcado() As Integer
        Get
            Return _qtMarcado
        End Get
        Set(value As Integer)
            _qtMarcado = value
        End Set
    End Property

    Public Property VlMarcado() As Decimal
        Get
            Return _vlMarcado
        End Get
        Set(value As Decimal)
            _vlMarcado = value
        End Set
    End Property

End Class
