''' <summary>
''' Holds two integer values that must be passed to its only constructor, so no instance exists
''' without them. Both stay writable through their properties afterwards.
''' </summary>
Public Class MDFeVO

#Region "Construtor"

    ''' <summary>
    ''' The parameters share their names with the properties, and the body writes the backing fields
    ''' directly.
    ''' </summary>
    Public Sub New(CdPessoaEmitente As Integer, NoMDFe As Integer)
        _cdPessoaEmitente = CdPessoaEmitente
        _noMDFe = NoMDFe
    End Sub

#End Region

    Private _cdPessoaEmitente As Integer
    Public Property CdPessoaEmitente() As Integer
        Get
            Return _cdPessoaEmitente
        End Get
        Set(value As Integer)
            _cdPessoaEmitente = value
        End Set
    End Property

    Private _noMDFe As Integer
    Public Property NoMDFe() As Integer
        Get
            Return _noMDFe
        End Get
        Set(value As Integer)
            _noMDFe = value
        End Set
    End Property

End Class
