'''<summary>
''' Objeto de negocio(Regras de Negocio) referente à tabela CartaoFidelidade
''' </summary>
Partial Public Class CartaoFidelidadeBO


#Region " Construtores "
    ''' <summary>
    ''' Keeps the caller's BancoDeDados; all DAL calls and clones in this class use it through
    ''' BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "
    Private _conexao As Common.DbConnection

    ''' <summary>
    ''' Persisted fields. Their setters raise the change flag only on a real change.
    ''' </summary>
    Private _cdCartaoFidelidade As Integer
    Private _cdClienteFidelidade As Integer
    Private _icSincronizado As Boolean
    Private _nmPortador As String
    Private _nmPessoa As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Public Property CdCartaoFidelidade() As Integer
        Get
            Return _cdCartaoFidelidade
        End Get
        Set(ByVal Value As Integer)
            ' Reassigning the current value does not mark the object as changed.
            If _cdCartaoFidelidade <> Value Then
                _cdCartaoFidelidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdClienteFidelidade() As Integer
        Get
            Return _cdClienteFidelidade
        End Get
        Set(ByVal Value As Integer)
            If _cdClienteFidelidade <> Value Then
                _cdClienteFidelidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPortador() As String
        Get
            Return _nmPortador
        End Get
        Set(ByVal Value As String)
            ' Nothing and an empty string compare equal in VB, so switching between them is not a
            ' change.
            If _nmPortador <> Value Then
                _nmPortador = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            If _nmPessoa <> Value Then
                _nmPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Concurrency stamp. It never raises the change flag, and _validar compares it with the stored
    ''' value when the mode is ALTERACAO.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When true, _validar skips every check.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
#Region " Inicialização "

    ''' <summary>
    ''' Resets the backing fields directly, so the change flag, edit mode, synchronising flag and
    ''' handle keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdCartaoFidelidade = 0
        _cdClienteFidelidade = 0
        _icSincronizado = False
        _nmPortador = String.Empty
        _nmPessoa = String.Empty
        _noCheckSum = 0
    End Sub

#End Region

#Region " Controle de Atualização "

    ''' <summary>
    ''' A Boolean set to Nothing is False, so a new object starts as unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Reports whether a checked setter has changed a value since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub

End Class
