''' <summary>
''' Holds one record made of counters, Decimal totals, identifying text and dates, each behind a
''' plain property, plus one setter that writes only on change. No member derives or checks one
''' value against another: the initial and final totals, the gross and net figures and the dated
''' fields are stored independently, so a caller must keep any relation between them itself. Integer
''' and Decimal fields start at 0, Strings at Nothing and Dates at Date.MinValue until set.
''' </summary>
Public Class ReducaoZIntegracaoVO

    Private _codReducao As Integer
    ''' <summary>
    ''' _data and _dtDataReducao are separate Date fields; setting one never updates the other.
    ''' </summary>
    Private _data As Date
    Private _nroTerminal As Integer
    Private _nroSerie As String
    Private _modelo As String
    ''' <summary>
    ''' _cooi, _coof and _cooz are plain Integers with no ordering enforced, so a _coof below _cooi
    ''' is stored as given.
    ''' </summary>
    Private _cooi As Integer
    Private _coof As Integer
    Private _cooz As Integer
    ''' <summary>
    ''' _gtInicial and _gtFinal stay independent: assigning 1000.00 and 1250.00 leaves both as set,
    ''' and nothing stores or checks the 250.00 between them.
    ''' </summary>
    Private _gtInicial As Decimal
    Private _gtFinal As Decimal
    ''' <summary>
    ''' _vendaLiq and _vendaBruta are not recomputed from the discount, cancellation or addition
    ''' fields that follow; each setter overwrites only its own field.
    ''' </summary>
    Private _vendaLiq As Decimal
    Private _vendaBruta As Decimal
    Private _isentos As Decimal
    Private _ntb As Decimal
    Private _stb As Decimal
    Private _canc As Decimal
    Private _descontos As Decimal
    Private _cro As Integer
    Private _idEmpresa As Integer
    Private _crz As Integer
    Private _acres As Decimal
    Private _opnf As Decimal
    Private _verificado As String
    ''' <summary>
    ''' _usultAlteracao and _dtUltimalteracao are not stamped automatically when other properties
    ''' change, so a caller must set them.
    ''' </summary>
    Private _usultAlteracao As Integer
    Private _dtUltimalteracao As Date
    Private _dtDataReducao As Date

    Public Property CodReducao As Integer
        Get
            Return _codReducao
        End Get
        Set(value As Integer)
            _codReducao = value
        End Set
    End Property

    Public Property Data As Date
        Get
            Return _data
        End Get
        Set(value As Date)
            _data = value
        End Set
    End Property

    Public Property NroTerminal As Integer
        Get
            Return _nroTerminal
        End Get
        Set(value As Integer)
            _nroTerminal = value
        End Set
    End Property

    Public Property NroSerie As String
        Get
            Return _nroSerie
        End Get
        Set(value As String)
            _nroSerie = value
        End Set
    End Property

    Public Property Modelo As String
        Get
            Return _modelo
        End Get
        Set(value As String)
            _modelo = value
        End Set
    End Property

    Public Property Cooi As Integer
        Get
            Return _cooi
        End Get
        Set(value As Integer)
            _cooi = value
        End Set
    End Property

    Public Property Coof As Integer
        Get
            Return _coof
        End Get
        Set(value As Integer)
            _coof = value
        End Set
    End Property

    Public Property Cooz As Integer
        Get
            Return _cooz
        End Get
        Set(value As Integer)
            _cooz = value
        End Set
    End Property

    Public Property GtInicial As Decimal
        Get
            Return _gtInicial
        End Get
        Set(value As Decimal)
            _gtInicial = value
        End Set
    End Property

    Public Property GtFinal As Decimal
        Get
            Return _gtFinal
        End Get
        Set(value As Decimal)
            _gtFinal = value
        End Set
    End Property

    ''' <summary>
    ''' The property is spelled VendaLIQ while its field is _vendaLiq. Casing has no effect in VB,
    ''' but reflection or a mapper that matches names case-sensitively sees VendaLIQ.
    ''' </summary>
    Public Property VendaLIQ As Decimal
        Get
            Return _vendaLiq
        End Get
        Set(value As Decimal)
            _vendaLiq = value
        End Set
    End Property

    Public Property VendaBruta As Decimal
        Get
            Return _vendaBruta
        End Get
        Set(value As Decimal)
            _vendaBruta = value
        End Set
    End Property

    Public Property Isentos As Decimal
        Get
            Return _isentos
        End Get
        Set(value As Decimal)
            _isentos = value
        End Set
    End Property

    Public Property Ntb As Decimal
        Get
            Return _ntb
        End Get
        Set(value As Decimal)
            _ntb = value
        End Set
    End Property

    Public Property Stb As Decimal
        Get
            Return _stb
        End Get
        Set(value As Decimal)
            _stb = value
        End Set
    End Property

    Public Property Canc As Decimal
        Get
            Return _canc
        End Get
        Set(value As Decimal)
            _canc = value
        End Set
    End Property

    Public Property Descontos As Decimal
        Get
            Return _descontos
        End Get
        Set(value As Decimal)
            _descontos = value
        End Set
    End Property

    Public Property CRO As Integer
        Get
            Return _cro
        End Get
        Set(value As Integer)
            _cro = value
        End Set
    End Property

    Public Property IdEmpresa As Integer
        Get
            Return _idEmpresa
        End Get
        Set(value As Integer)
            _idEmpresa = value
        End Set
    End Property

    Public Property Crz As Integer
        Get
            Return _crz
        End Get
        Set(value As Integer)
            _crz = value
        End Set
    End Property

    Public Property Acres As Decimal
        Get
            Return _acres
        End Get
        Set(value As Decimal)
            _acres = value
        End Set
    End Property

    Public Property OpNf As Decimal
        Get
            Return _opnf
        End Get
        Set(value As Decimal)
            _opnf = value
        End Set
    End Property

    Public Property Verificado As String
        Get
            Return _verificado
        End Get
        Set(value As String)
            _verificado = value
        End Set
    End Property

    Public Property UsultAlteracao As Integer
        Get
            Return _usultAlteracao
        End Get
        Set(value As Integer)
            _usultAlteracao = value
        End Set
    End Property

    Public Property DtUltimAlteracao As Date
        Get
            Return _dtUltimalteracao
        End Get
        Set(value As Date)
            _dtUltimalteracao = value
        End Set
    End Property

    ''' <summary>
    ''' The field starts at Date.MinValue. Setting a date writes it, and setting that same date
    ''' again fails the &lt;&gt; test and skips the write, leaving the same stored value a plain
    ''' assignment would; no event or flag is tied to the change.
    ''' </summary>
    Public Property DtDataReducao As Date
        Get
            Return _dtDataReducao
        End Get
        Set(value As Date)
            If _dtDataReducao <> value Then
                _dtDataReducao = value
            End If
        End Set
    End Property

End Class
