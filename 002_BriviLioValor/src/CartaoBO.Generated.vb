'''<summary>
''' Objeto de negocio(Regras de Negocio) referente à tabela Cartao
''' </summary>
Partial Public Class CartaoBO

#Region " Construtores "

    ''' <summary>
    ''' Keeps the BancoDeDados passed by the caller. Every DAL call in this class receives it
    ''' through BDados, and a clone built from it works against the same database.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Backing fields for the persisted columns. Each setter below raises the change flag only when
    ''' the new value differs from the stored one.
    ''' </summary>
    Private _cdCartao As Integer
    Private _cdCliente As Integer
    Private _cdCnpjCpf As String
    Private _cdIEstRg As String
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoCartao As Integer
    Private _icSincronizado As Boolean
    Private _nmPessoa As String
    Private _noTipoPessoa As Byte

    ''' <summary>
    ''' Descriptive values and control state. _consultar loads the first three from the query
    ''' result, but _clonarObjeto does not copy them and _objetoEIgual does not compare them.
    ''' </summary>
    Private _dsTipoPessoa As String
    Private _nmCliente As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' The edit mode that _salvar reads to choose between insert and update.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Public Property CdCartao() As Integer
        Get
            Return _cdCartao
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change raises the flag, so reassigning the same value leaves
            ' FoiAtualizado as it was.
            If _cdCartao <> Value Then
                _cdCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Integer)
            If _cdCliente <> Value Then
                _cdCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCnpjCpf() As String
        Get
            Return _cdCnpjCpf
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not count as a change.
            If _cdCnpjCpf <> Value Then
                _cdCnpjCpf = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal Value As String)
            If _cdIEstRg <> Value Then
                _cdIEstRg = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoCartao() As Integer
        Get
            Return _cdTipoCartao
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoCartao <> Value Then
                _cdTipoCartao = Value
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

    Public Property NoTipoPessoa() As Byte
        Get
            Return _noTipoPessoa
        End Get
        Set(ByVal Value As Byte)
            If _noTipoPessoa <> Value Then
                _noTipoPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsTipoPessoa() As String
        Get
            Return _dsTipoPessoa
        End Get
        Set(ByVal Value As String)
            If _dsTipoPessoa <> Value Then
                _dsTipoPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal Value As String)
            If _nmCliente <> Value Then
                _nmCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Concurrency stamp. Its setter never raises the change flag, and _validar compares it with
    ''' the value stored in the database before an update.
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
    ''' When true, _validar returns before any check, including the checksum comparison.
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

    ''' <summary>
    ''' Read-only; DefinirBDados is the only way shown to replace the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region
#Region " Inicialização "

    ''' <summary>
    ''' Writes the backing fields directly, so the change flag keeps its current value. Edit mode,
    ''' the synchronising flag and the database handle are not touched.
    ''' </summary>
    Public Sub Limpar()
        _cdCartao = 0
        _cdCliente = 0
        _cdCnpjCpf = String.Empty
        _cdIEstRg = String.Empty
        _cdPessoaUsuaria = 0
        _cdTipoCartao = 0
        _icSincronizado = False
        _nmPessoa = String.Empty
        _noTipoPessoa = 0

        _dsTipoPessoa = String.Empty
        _nmCliente = String.Empty
        _noCheckSum = 0
    End Sub

#End Region

#Region " Controle de Atualização "

    ''' <summary>
    ''' Nothing for a Boolean means False, so a new object starts as unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' True once any checked setter has changed a persisted value since construction or since the
    ''' last _consultar, which clears it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
#End Region

    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        _BDados = BDados
    End Sub

End Class
