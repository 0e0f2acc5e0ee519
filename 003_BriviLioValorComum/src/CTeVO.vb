''' <summary>
''' Carries the issuer code, type code and number of one CTe, all set together by the constructor.
''' </summary>
Public Class CTeVO

    Public Sub New(CdPessoaEmitente As Integer, CdTipoCTe As Integer, NoCTe As Integer)

        Me.CdPessoaEmitente = CdPessoaEmitente
        Me.CdTipoCTe = CdTipoCTe
        Me.NoCTe = NoCTe

    End Sub

    Public Property CdPessoaEmitente As Integer
    Public Property NoCTe As Integer
    Public Property CdTipoCTe As String


End Class
