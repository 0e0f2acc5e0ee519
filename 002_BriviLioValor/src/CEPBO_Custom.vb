' Holds the database handle that CEPBO's queries and saves use. Also holds the change flag, which
' the setters raise on a differing value and _consultar clears after loading.
Partial Public Class CEPBO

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
    ''' Bypasses the setters, so the change flag keeps its value; _consultar then throws until CdEp
    ''' is set again.
    ''' </summary>
    Public Sub Limpar()
        _cdBairro = Nothing
        _cdCidade = Nothing
        _cdEp = String.Empty
        _cdTipoLogradouro = Nothing
        _cdUF = Nothing
        _icSincronizado = Nothing
        _nmLogradouro = String.Empty
        ' -1 is also the value _consultar assigns for a null No_BDFezAtualizacao.
        _noBDFezAtualizacao = -1
        _nmCidade = String.Empty
        _nmBairro = String.Empty
        _nmTipoLogradouro = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

End Class
