''' <summary>
''' Business process of ResumoEletronicoCartaoEDI (card statement summaries), as far as the
''' synchronisation (AtualizacaoBP) uses it: reading one summary by its key on a given connection.
''' </summary>
Public Class ResumoEletronicoCartaoEDIBP

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' The summary with this key, or Nothing when there is none.
    ''' </summary>
    Friend Function _obter(ByVal CdPessoaUsuaria As Integer, ByVal IdResumoEletronicoCartaoEDI As Integer) As ResumoEletronicoCartaoEDIBO
        Dim ResumoDAL As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
        If Not ResumoDAL._existe(BDados, CdPessoaUsuaria, IdResumoEletronicoCartaoEDI) Then Return Nothing
        Dim ResumoBO As New ResumoEletronicoCartaoEDIBO(BDados)
        ResumoBO.CdPessoaUsuaria = CdPessoaUsuaria
        ResumoBO.IdResumoEletronicoCartaoEDI = IdResumoEletronicoCartaoEDI
        ResumoBO._consultar()
        Return ResumoBO
    End Function

End Class
