''' <summary>
''' Pairs two Integer codes, set together by the only constructor and changeable afterwards through
''' plain properties.
''' </summary>
Public Class BoletoVO

    Private _cdPessoaUsuaria As Integer
    Private _cdContaAReceber As Integer

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property

    Public Property CdContaAReceber As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(value As Integer)
            _cdContaAReceber = value
        End Set
    End Property

    ''' <summary>
    ''' With no parameterless constructor, both codes must be supplied; zero or negative values are
    ''' accepted as given.
    ''' </summary>
    Public Sub New(CdPessoaUsuaria As Integer, CdContaAReceber As Integer)
        _cdPessoaUsuaria = CdPessoaUsuaria
        _cdContaAReceber = CdContaAReceber
    End Sub

End Class
