''' <summary>
''' Mutable record of seventeen values, each with one private field and one property, and no logic
''' in any accessor. It gathers three RFID identification strings, a Long reading, a volume, a
''' nozzle description, several integer codes and four Decimal money values into one object for
''' callers to fill and read. Nothing here checks that these values agree with each other, so any
''' such rule is enforced by the code that uses the object.
''' </summary>
Public Class AbastecimentoTWCVO

    Private _dsTerminalTWC As String
    ''' <summary>
    ''' The three RFID identifiers are kept as strings, so whatever text a caller assigns, including
    ''' leading zeros, is returned unchanged. Each is Nothing until it is assigned.
    ''' </summary>
    Private _dsIdentificacaoRFIDVeiculo As String
    Private _dsIdentificacaoRFIDFrentista As String
    Private _dsIdentificacaoRFIDMotorista As String
    ''' <summary>
    ''' NoHodometro is Long while NoMatricula is Integer, so only the first can go beyond
    ''' 2,147,483,647.
    ''' </summary>
    Private _noHodometro As Long
    Private _noMatricula As Integer
    ''' <summary>
    ''' QtVolume is not derived from VlTotalAbastecer and VlPrecoUnitario. For a total of 100.00 at
    ''' a unit price of 5.00, a caller has to store 20 itself.
    ''' </summary>
    Private _qtVolume As Decimal
    Private _dsBico As String
    Private _cdGrupoCliente As Integer
    Private _cdFuncionario As Integer
    Private _cdCliente As Integer
    Private _cdVeiculo As Integer
    ''' <summary>
    ''' VlTotalAbastecer, VlPrecoUnitario, VlLimite and VlSaldo are independent Decimal fields. No
    ''' accessor compares the total with the limit or the balance, so a total of 300 with a balance
    ''' of 200 is accepted as is.
    ''' </summary>
    Private _vlTotalAbastecer As Decimal
    Private _vlPrecoUnitario As Decimal
    Private _vlLimite As Decimal
    Private _vlSaldo As Decimal
    ''' <summary>
    ''' CdDesbloqueioBico starts at 0, so a value of 0 cannot be told apart from one that was never
    ''' assigned.
    ''' </summary>
    Private _cdDesbloqueioBico As Integer

    Public Property DsTerminalTWC() As String
        Get
            Return _dsTerminalTWC
        End Get
        Set(value As String)
            _dsTerminalTWC = value
        End Set
    End Property

    Public Property DsIdentificacaoRFIDVeiculo() As String
        Get
            Return _dsIdentificacaoRFIDVeiculo
        End Get
        Set(value As String)
            _dsIdentificacaoRFIDVeiculo = value
        End Set
    End Property

    Public Property DsIdentificacaoRFIDFrentista() As String
        Get
            Return _dsIdentificacaoRFIDFrentista
        End Get
        Set(value As String)
            _dsIdentificacaoRFIDFrentista = value
        End Set
    End Property

    Public Property DsIdentificacaoRFIDMotorista() As String
        Get
            Return _dsIdentificacaoRFIDMotorista
        End Get
        Set(value As String)
            _dsIdentificacaoRFIDMotorista = value
        End Set
    End Property

    Public Property NoHodometro() As Long
        Get
            Return _noHodometro
        End Get
        Set(value As Long)
            _noHodometro = value
        End Set
    End Property

    Public Property NoMatricula() As Integer
        Get
            Return _noMatricula
        End Get
        Set(value As Integer)
            _noMatricula = value
        End Set
    End Property

    Public Property QtVolume() As Decimal
        Get
            Return _qtVolume
        End Get
        Set(value As Decimal)
            _qtVolume = value
        End Set
    End Property

    Public Property DsBico() As String
        Get
            Return _dsBico
        End Get
        Set(value As String)
            _dsBico = value
        End Set
    End Property

    Public Property CdGrupoCliente() As Integer
        Get
            Return _cdGrupoCliente
        End Get
        Set(value As Integer)
            _cdGrupoCliente = value
        End Set
    End Property

    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(value As Integer)
            _cdFuncionario = value
        End Set
    End Property

    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(value As Integer)
            _cdCliente = value
        End Set
    End Property

    Public Property CdVeiculo() As Integer
        Get
            Return _cdVeiculo
        End Get
        Set(value As Integer)
            _cdVeiculo = value
        End Set
    End Property

    Public Property VlTotalAbastecer() As Decimal
        Get
            Return _vlTotalAbastecer
        End Get
        Set(value As Decimal)
            _vlTotalAbastecer = value
        End Set
    End Property

    Public Property VlPrecoUnitario() As Decimal
        Get
            Return _vlPrecoUnitario
        End Get
        Set(value As Decimal)
            _vlPrecoUnitario = value
        End Set
    End Property

    Public Property VlLimite() As Decimal
        Get
            Return _vlLimite
        End Get
        Set(value As Decimal)
            _vlLimite = value
        End Set
    End Property

    Public Property VlSaldo() As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(value As Decimal)
            _vlSaldo = value
        End Set
    End Property

    Public Property CdDesbloqueioBico() As Integer
        Get
            Return _cdDesbloqueioBico
        End Get
        Set(value As Integer)
            _cdDesbloqueioBico = value
        End Set
    End Property

End Class
