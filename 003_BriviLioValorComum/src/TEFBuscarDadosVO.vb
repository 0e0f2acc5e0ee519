''' <summary>
''' Card-terminal transaction data. Every field is text, so amounts, dates and installments are
''' neither parsed nor checked here.
''' </summary>
Public Class TEFBuscarDadosVO
    ''' <summary>
    ''' Backing store for the currency value; the class exposes no property named after it, so
    ''' callers read and write it only as NewProperty.
    ''' </summary>
    Private _PWINFO_CURRENCY As String

    ''' <summary>
    ''' Like every auto-property here, it starts as Nothing on a new instance, so a field the caller
    ''' never filled reads as Nothing rather than as empty text.
    ''' </summary>
    Public Property PWINFO_OPERATION As String
    Public Property PWINFO_MERCHANTCNPJCPF As String
    Public Property PWINFO_TOTAMNT As String
    ''' <summary>
    ''' NewProperty only reads and writes the _PWINFO_CURRENCY field. No other member uses that
    ''' field.
    ''' </summary>
    Public Property NewProperty As String
        Get
            ' Returns Nothing until the setter has run at least once.
            Return _PWINFO_CURRENCY
        End Get
        Set(value As String)
            ' Stores the value exactly as given, with no trimming or check, so Nothing and empty
            ' text are both kept.
            _PWINFO_CURRENCY = value
        End Set
    End Property
    Public Property PWINFO_FISCALREF As String
    Public Property PWINFO_CARDTYPE As String
    Public Property PWINFO_PRODUCTNAME As String
    Public Property PWINFO_DATETIME As String
    Public Property PWINFO_REQNUM As String
    Public Property PWINFO_AUTHSYST As String
    Public Property PWINFO_VIRTMERCH As String
    Public Property PWINFO_AUTMERCHID As String
    Public Property PWINFO_FINTYPE As String
    Public Property PWINFO_INSTALLMENTS As String
    Public Property PWINFO_INSTALLMDATE As String
    Public Property PWINFO_RESULTMSG As String
    Public Property PWINFO_AUTLOCREF As String
    Public Property PWINFO_AUTEXTREF As String
    Public Property PWINFO_AUTHCODE As String
    Public Property PWINFO_AUTRESPCODE As String
    Public Property PWINFO_DISCOUNTAMT As String
    Public Property PWINFO_CASHBACKAMT As String
    Public Property PWINFO_CARDNAME As String
    Public Property PWINFO_BOARDINGTAX As String
    Public Property PWINFO_TIPAMOUNT As String
    Public Property PWINFO_RCPTMERCH As String
    Public Property PWINFO_RCPTCHOLDER As String
    Public Property PWINFO_RCPTCHSHORT As String
    Public Property PWINFO_TRNORIGDATE As String
    Public Property PWINFO_TRNORIGNSU As String
    Public Property PWINFO_TRNORIGAUTH As String
    Public Property PWINFO_LANGUAGE As String
    Public Property PWINFO_TRNORIGTIME As String
    ''' <summary>
    ''' This one carries the PWPTI_ prefix, unlike the PWINFO_ fields around it.
    ''' </summary>
    Public Property PWPTI_RESULT As String
    Public Property PWINFO_CARDENTMODE As String
    Public Property PWINFO_CARDPARCPAN As String
    Public Property PWINFO_CHOLDVERIF As String
    ''' <summary>
    ''' The four merchant data slots are separate properties rather than a list, so each is set and
    ''' read by its own name.
    ''' </summary>
    Public Property PWINFO_MERCHADDDATA1 As String
    Public Property PWINFO_MERCHADDDATA2 As String
    Public Property PWINFO_MERCHADDDATA3 As String
    Public Property PWINFO_MERCHADDDATA4 As String
    ''' <summary>
    ''' The PND-prefixed group repeats the names of AUTHSYST, VIRTMERCH, AUTLOCREF and AUTEXTREF
    ''' above, but these are independent properties and nothing here copies values between the two
    ''' sets.
    ''' </summary>
    Public Property PWINFO_PNDAUTHSYST As String
    Public Property PWINFO_PNDVIRTMERCH As String
    Public Property PWINFO_PNDAUTLOCREF As String
    Public Property PWINFO_PNDAUTEXTREF As String
    Public Property PWINFO_DUEAMNT As String
    Public Property PWINFO_READJUSTEDAMNT As String

End Class
