' Holds a flat group of values for one record: person, supply, cashier and employee codes, a
' payment type code and name, terminal details, a progress number, a TEF transaction number and a
' loyalty redemption code. Each value sits in a private field behind a get/set property with no
' logic. No property reads another, so there is no required call order and any subset can be
' filled independently. The object only carries values between the code that fills it and the code
' that reads it.
Namespace VO
''' <summary>
''' Lives in Comum.VO. Integer members default to 0 and String members to Nothing, and setters store
''' values as given.
''' </summary>
Public Class PosSitefVO
    ''' <summary>
    ''' Integer has no Nothing state, so a 0 here cannot be told apart from a person code that was
    ''' never assigned.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property

    Private _dsIdentificacao As String
    Public Property DsIdentificacao() As String
        Get
            Return _dsIdentificacao
        End Get
        Set(value As String)
            _dsIdentificacao = value
        End Set
    End Property

    ''' <summary>
    ''' As with the other Integer codes, a 0 in CdAbastecimento looks the same whether it was set or
    ''' left at its default.
    ''' </summary>
    Private _cdAbastecimento As Integer
    Public Property CdAbastecimento() As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(value As Integer)
            _cdAbastecimento = value
        End Set
    End Property

    Private _cdCaixa As Integer
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(value As Integer)
            _cdCaixa = value
        End Set
    End Property

    Private _cdFuncionario As Integer
    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(value As Integer)
            _cdFuncionario = value
        End Set
    End Property

    ''' <summary>
    ''' CdTipoRecebimento and NmTipoRecebimento are set separately, and nothing here keeps the name
    ''' matching the code.
    ''' </summary>
    Private _cdTipoRecebimento As Integer
    Public Property CdTipoRecebimento() As Integer
        Get
            Return _cdTipoRecebimento
        End Get
        Set(value As Integer)
            _cdTipoRecebimento = value
        End Set
    End Property

    ''' <summary>
    ''' NmTipoRecebimento stays Nothing until assigned, even when CdTipoRecebimento has been set.
    ''' </summary>
    Private _nmTipoRecebimento As String
    Public Property NmTipoRecebimento() As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(value As String)
            _nmTipoRecebimento = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, so leading zeros survive: a terminal id "00000001" is returned unchanged,
    ''' whereas an Integer would turn it into 1.
    ''' </summary>
    Private _terminal As String
    Public Property Terminal() As String
        Get
            Return _terminal
        End Get
        Set(value As String)
            _terminal = value
        End Set
    End Property

    ''' <summary>
    ''' Terminal, NumeroSerie, VersaoAPL and ModalidadeAPL are free strings with no format enforced
    ''' here.
    ''' </summary>
    Private _numeroSerie As String
    Public Property NumeroSerie() As String
        Get
            Return _numeroSerie
        End Get
        Set(value As String)
            _numeroSerie = value
        End Set
    End Property

    Private _versaoAPL As String
    Public Property VersaoAPL() As String
        Get
            Return _versaoAPL
        End Get
        Set(value As String)
            _versaoAPL = value
        End Set
    End Property

    Private _modalidadeAPL As String
    Public Property ModalidadeAPL() As String
        Get
            Return _modalidadeAPL
        End Get
        Set(value As String)
            _modalidadeAPL = value
        End Set
    End Property

    ''' <summary>
    ''' NoAndamento has no range check, so negative or zero values are stored as given.
    ''' </summary>
    Private _noAndamento As Integer
    Public Property NoAndamento() As Integer
        Get
            Return _noAndamento
        End Get
        Set(value As Integer)
            _noAndamento = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so values above 2,147,483,647 cannot be held.
    ''' </summary>
    Private _noTransacaoTEF As Integer
    ''' <summary>
    ''' A transaction number cannot exceed Integer.MaxValue. Converting a larger Long with CInt
    ''' throws OverflowException rather than wrapping. Leading zeros are dropped, so "000123"
    ''' becomes 123.
    ''' </summary>
    Public Property NoTransacaoTEF() As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(value As Integer)
            _noTransacaoTEF = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0 when no value is set.
    ''' </summary>
    Private _cdResgateFidelidadeAdministradora As Integer
    ''' <summary>
    ''' Because 0 is also the default, a stored 0 cannot be distinguished from a redemption code
    ''' that was never set.
    ''' </summary>
    Public Property CdResgateFidelidadeAdministradora() As Integer
        Get
            Return _cdResgateFidelidadeAdministradora
        End Get
        Set(value As Integer)
            _cdResgateFidelidadeAdministradora = value
        End Set
    End Property

End Class
End Namespace
