''' <summary>
''' Business process of Promocao, as far as the synchronisation (AtualizacaoBP) uses it: reading
''' one promotion by its key on a given connection.
''' </summary>
Public Class PromocaoBP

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
    ''' The promotion with this key, or Nothing when there is none.
    ''' </summary>
    Friend Function _obter(ByVal CdPessoaUsuaria As Integer, ByVal CdPromocao As Integer) As PromocaoBO
        Dim PromocaoDAL As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()
        If Not PromocaoDAL._existe(BDados, CdPessoaUsuaria, CdPromocao) Then Return Nothing
        Dim PromocaoBO As New PromocaoBO(BDados)
        PromocaoBO.CdPessoaUsuaria = CdPessoaUsuaria
        PromocaoBO.CdPromocao = CdPromocao
        PromocaoBO._consultar()
        Return PromocaoBO
    End Function

End Class
