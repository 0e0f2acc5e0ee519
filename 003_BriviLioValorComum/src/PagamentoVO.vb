''' <summary>
''' Pairs two Integer codes set by the only constructor and still writable through plain properties.
''' </summary>
Public Class PagamentoVO

    Private _cdPessoaUsuaria As Integer
    Private _cdPagamento As Integer

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property

    Public Property CdPagamento As Integer
        Get
            Return _cdPagamento
        End Get
        Set(value As Integer)
            _cdPagamento = value
        End Set
    End Property

    ''' <summary>
    ''' Declaring this constructor leaves no parameterless one, so both codes are required. The
    ''' parameters shadow the properties here, so the fields are assigned directly.
    ''' </summary>
    Public Sub New(CdPessoaUsuaria As Integer, CdPagamento As Integer)
        _cdPessoaUsuaria = CdPessoaUsuaria
        _cdPagamento = CdPagamento
    End Sub

End Class
