''' <summary>
''' Holds one Integer count per receipt kind, eleven counts in all, each named by its property. The
''' class only stores the counts and sums nothing, so a caller that needs a total adds all eleven
''' properties itself. For example, 3 in QtRecebimentoDinheiro plus 2 in QtRecebimentoCheque plus 0
''' in every other count gives 5. Every count starts at 0, so a kind that was never set looks the
''' same as a kind with no receipts. The properties are independent and can be set in any order.
''' </summary>
Public Class TipoRecebimentoVO

    #Region " Atributos "

    ''' <summary>
    ''' Setters here and below accept any Integer, including negatives, without a range check.
    ''' </summary>
    Private _qtRecebimentoDinheiro As Integer
    Public Property QtRecebimentoDinheiro() As Integer
        Get
            Return _qtRecebimentoDinheiro
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoDinheiro = Value
        End Set
    End Property

    Private _qtRecebimentoOutros As Integer
    Public Property QtRecebimentoOutros() As Integer
        Get
            Return _qtRecebimentoOutros
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoOutros = Value
        End Set
    End Property

    Private _qtRecebimentoSITEF As Integer
    Public Property QtRecebimentoSITEF() As Integer
        Get
            Return _qtRecebimentoSITEF
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoSITEF = Value
        End Set
    End Property

    ''' <summary>
    ''' This count is kept apart from QtRecebimentoSITEF. The class does not add either count into
    ''' the other, so a caller must avoid counting the same receipt in both.
    ''' </summary>
    Private _qtRecebimentoSitefCombustivel As Integer
    Public Property QtRecebimentoSitefCombustivel() As Integer
        Get
            Return _qtRecebimentoSitefCombustivel
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoSitefCombustivel = Value

        End Set
    End Property

    Private _qtRecebimentoCashbackbeblue As Integer
    Public Property QtRecebimentoCashbackbeblue() As Integer
        Get
            Return _qtRecebimentoCashbackbeblue
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoCashbackbeblue = Value
        End Set
    End Property

    Private _qtRecebimentoPostoAki As Integer
    Public Property QtRecebimentoPostoAki() As Integer
        Get
            Return _qtRecebimentoPostoAki
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoPostoAki = Value
        End Set
    End Property

    Private _qtRecebimentoSAGE As Integer
    Public Property QtRecebimentoSAGE() As Integer
        Get
            Return _qtRecebimentoSAGE
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoSAGE = Value
        End Set
    End Property

    Private _qtRecebimentoCheque As Integer
    Public Property QtRecebimentoCheque() As Integer
        Get
            Return _qtRecebimentoCheque
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoCheque = Value
        End Set
    End Property

    Private _qtRecebimentoCartaFrete As Integer
    Public Property QtRecebimentoCartaFrete() As Integer
        Get
            Return _qtRecebimentoCartaFrete
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoCartaFrete = Value
        End Set
    End Property


    Private _qtRecebimentoHaver As Integer
    Public Property QtRecebimentoHaver() As Integer
        Get
            Return _qtRecebimentoHaver
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoHaver = Value
        End Set
    End Property


    ''' <summary>
    ''' This is the last of the counts. A new receipt kind needs its own property here, and any
    ''' caller that totals the counts must include it.
    ''' </summary>
    Private _qtRecebimentoSitefCarteiraDigital As Integer
    Public Property QtRecebimentoSitefCarteiraDigital() As Integer
        Get
            Return _qtRecebimentoSitefCarteiraDigital
        End Get
        Set(ByVal Value As Integer)
            _qtRecebimentoSitefCarteiraDigital = Value
        End Set
    End Property

#End Region

End Class
