''' <summary>
''' Identifies one fiscal printer by model text, series text and an Integer number, each stored
''' unchanged in its own private field through a read-write property.
''' </summary>
Public Class RegistroC400CofinsVO


    Private _DsModeloECF As String

    Public Property DsModeloECF() As String
        Get
            Return _DsModeloECF
        End Get
        Set(ByVal value As String)
            _DsModeloECF = value
        End Set
    End Property

    Private _NoSerie As String

    Public Property NoSerie() As String
        Get
            Return _NoSerie
        End Get
        Set(ByVal value As String)
            _NoSerie = value
        End Set
    End Property

    ''' <summary>
    ''' NoImpressora reads 0 until assigned.
    ''' </summary>
    Private _NoImpressora As Integer

    Public Property NoImpressora() As Integer
        Get
            Return _NoImpressora
        End Get
        Set(ByVal value As Integer)
            _NoImpressora = value
        End Set
    End Property

End Class
