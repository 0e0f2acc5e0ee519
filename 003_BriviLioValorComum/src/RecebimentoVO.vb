''' <summary>
''' Records one payment received: the user, its type, amount and date, plus bank references,
''' document codes and links to other records. Every member is a private field behind a plain getter
''' and setter, so the object enforces no relation between them. For example, nothing requires the
''' bank fields to be filled for any particular type code. Unset Integers read 0, Strings Nothing,
''' the Decimal 0, the Date Date.MinValue and the enum its zero value, so 0 doubles as not set.
''' </summary>
Public Class RecebimentoVO

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property

    Private _noRecebimento As Integer
    Public Property NoRecebimento As Integer
        Get
            Return _noRecebimento
        End Get
        Set(value As Integer)
            _noRecebimento = value
        End Set
    End Property

    ''' <summary>
    ''' NmTipoRecebimento and CdTipoRecebimento are stored separately, and setting one does not
    ''' update the other, so callers must keep the name and code in step.
    ''' </summary>
    Private _NmTipoRecebimento As String
    Public Property NmTipoRecebimento As String
        Get
            Return _NmTipoRecebimento
        End Get
        Set(value As String)
            _NmTipoRecebimento = value
        End Set
    End Property

    Private _cdTipoRecebimento As Integer
    Public Property CdTipoRecebimento As Integer
        Get
            Return _cdTipoRecebimento
        End Get
        Set(value As Integer)
            _cdTipoRecebimento = value
        End Set
    End Property

    Private _NmIdDocumentoRec As String
    Public Property NmIdDocumentoRec As String
        Get
            Return _NmIdDocumentoRec
        End Get
        Set(value As String)
            _NmIdDocumentoRec = value
        End Set
    End Property

    Private _dsAutorizacao As String
    Public Property DsAutorizacao As String
        Get
            Return _dsAutorizacao
        End Get
        Set(value As String)
            _dsAutorizacao = value
        End Set
    End Property

    ''' <summary>
    ''' CdBanco, CdAgencia and CdConta are Integers, so leading zeros are lost: an agency entered as
    ''' "0123" and converted would be stored and returned as 123. DsConta, a String, keeps the text
    ''' exactly as given.
    ''' </summary>
    Private _CdBanco As Integer
    Public Property CdBanco As Integer
        Get
            Return _CdBanco
        End Get
        Set(value As Integer)
            _CdBanco = value
        End Set
    End Property

    Private _cdAgencia As Integer
    Public Property CdAgencia As Integer
        Get
            Return _cdAgencia
        End Get
        Set(value As Integer)
            _cdAgencia = value
        End Set
    End Property

    Private _cdConta As Integer
    Public Property CdConta As Integer
        Get
            Return _cdConta
        End Get
        Set(value As Integer)
            _cdConta = value
        End Set
    End Property

    Private _cdCaixa As Integer
    Public Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get
        Set(value As Integer)
            _cdCaixa = value
        End Set
    End Property

    ''' <summary>
    ''' Until set, this holds whichever member of Enumerador.TipoDocumentoDebito has the value 0, or
    ''' the bare 0 if no member has it.
    ''' </summary>
    Private _tpTipoDocDebito As Enumerador.TipoDocumentoDebito
    Public Property TpTipoDocDebito As Enumerador.TipoDocumentoDebito
        Get
            Return _tpTipoDocDebito
        End Get
        Set(value As Enumerador.TipoDocumentoDebito)
            _tpTipoDocDebito = value
        End Set
    End Property

    Private _dsConta As String
    Public Property DsConta As String
        Get
            Return _dsConta
        End Get
        Set(value As String)
            _dsConta = value
        End Set
    End Property

    ''' <summary>
    ''' No sign or range check is made, so negative or zero amounts are stored as given.
    ''' </summary>
    Private _VlRecebimento As Decimal
    Public Property VlRecebimento As Decimal
        Get
            Return _VlRecebimento
        End Get
        Set(value As Decimal)
            _VlRecebimento = value
        End Set
    End Property

    Private _dtRecebimento As Date
    Public Property DtRecebimento As Date
        Get
            Return _dtRecebimento
        End Get
        Set(value As Date)
            _dtRecebimento = value
        End Set
    End Property

    ''' <summary>
    ''' CdCmc7 is kept as a String, so its characters, including any leading zeros, are preserved
    ''' unchanged.
    ''' </summary>
    Private _cdCmc7 As String
    Public Property CdCmc7 As String
        Get
            Return _cdCmc7
        End Get
        Set(value As String)
            _cdCmc7 = value
        End Set
    End Property

    ''' <summary>
    ''' The pairs suffixed 0 and 1 (CdCgcCpf0/CdCgcCpf1 and CdTipo0/CdTipo1) are four independent
    ''' values. The class does not tie a CdTipo to a CdCgcCpf by suffix or check them against each
    ''' other.
    ''' </summary>
    Private _cdCgcCpf0 As String
    Public Property CdCgcCpf0 As String
        Get
            Return _cdCgcCpf0
        End Get
        Set(value As String)
            _cdCgcCpf0 = value
        End Set
    End Property

    Private _CdCgcCpf1 As String
    Public Property CdCgcCpf1 As String
        Get
            Return _CdCgcCpf1
        End Get
        Set(value As String)
            _CdCgcCpf1 = value
        End Set
    End Property

    Private _cdTipo0 As Integer
    Public Property CdTipo0 As Integer
        Get
            Return _cdTipo0
        End Get
        Set(value As Integer)
            _cdTipo0 = value
        End Set
    End Property

    Private _cdTipo1 As Integer
    Public Property CdTipo1 As Integer
        Get
            Return _cdTipo1
        End Get
        Set(value As Integer)
            _cdTipo1 = value
        End Set
    End Property

    Private _noTransacaoTEF As Integer
    Public Property NoTransacaoTEF As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(value As Integer)
            _noTransacaoTEF = value
        End Set
    End Property

    ''' <summary>
    ''' CdContaAReceber, CdHaver and CdResgateFidelidadeAdministradora each default to 0, so a
    ''' receipt with none of these links set reads 0 in all three.
    ''' </summary>
    Private _cdContaAReceber As Integer
    Public Property CdContaAReceber As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(value As Integer)
            _cdContaAReceber = value
        End Set
    End Property

    Private _cdHaver As Integer
    Public Property CdHaver As Integer
        Get
            Return _cdHaver
        End Get
        Set(value As Integer)
            _cdHaver = value
        End Set
    End Property

    Private _CdResgateFidelidadeAdministradora As Integer
    Public Property CdResgateFidelidadeAdministradora As Integer
        Get
            Return _CdResgateFidelidadeAdministradora
        End Get
        Set(value As Integer)
            _CdResgateFidelidadeAdministradora = value
        End Set
    End Property
End Class
