' Holds the database handle that CertificadoBO's queries and saves use. Also holds the change
' flag, which the setters raise on a differing value and _consultar clears after loading.
Partial Public Class CertificadoBO

    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean = False

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Bypasses the setters, so the change flag keeps its value; _consultar then throws until both
    ''' key fields are set again.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsCertificado = String.Empty
        _dsToken1 = String.Empty
        _dsToken2 = String.Empty
        _noVersaoTLS = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

End Class
