Partial Public Class AlmoxarifadoBO

#Region "Atributos"

    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' Variável que armazena CdAlmoxarifado
    ''' </summary>
    Private _cdAlmoxarifado As Int32
    ''' <summary>
    ''' Variável que armazena CdPessoaUsuaria
    ''' </summary>
    Private _cdPessoaUsuaria As Int32
    ''' <summary>
    ''' Variável que armazena IcSincronizado
    ''' </summary>
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Variável que armazena NmAlmoxarifado
    ''' </summary>
    Private _nmAlmoxarifado As String
    ''' <summary>
    ''' Variável que armazena NoCheckSum
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Variável que armazena NoEdicaoObjeto
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' Variável que armazena IcSincronizando
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Variável que armazena BDados
    ''' </summary>
    Private _BDados As BancoDeDados

#End Region 'Atributos

#Region "Construtor"

    ''' <summary>
    ''' Construtor do objeto AlmoxarifadoBO
    ''' </summary>
    ''' <param name="BDados">Objeto da conexão com o banco de dados</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Friend, so instances are created only inside this assembly. Every load, save and
        ' delete made by this object goes through the stored BDados.
        _BDados = BDados
    End Sub

#End Region 'Construtor

#Region "Propriedades"

    ''' <summary>
    ''' Definição da propriedade CdAlmoxarifado
    ''' </summary>
    Public Property CdAlmoxarifado() As Int32
        Get
            Return _cdAlmoxarifado
        End Get
        Set(value As Int32)
            ' The change flag is raised only when the value really differs. Assigning the same
            ' value leaves FoiAtualizado as it was.
            If _cdAlmoxarifado <> value Then
                _cdAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade CdPessoaUsuaria
    ''' </summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade IcSincronizado
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade NmAlmoxarifado
    ''' </summary>
    Public Property NmAlmoxarifado() As String
        Get
            Return _nmAlmoxarifado
        End Get
        Set(value As String)
            ' The Visual Basic string operator treats Nothing and String.Empty as equal, so
            ' swapping one for the other does not raise the change flag.
            If _nmAlmoxarifado <> value Then
                _nmAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade NoCheckSum
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando do not raise the change flag, and
            ' _objetoEIgual does not compare them.
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade NoEdicaoObjeto
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade IcSincronizando
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Definição da propriedade BDados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Propriedades

#Region "Métodos"

    ''' <summary>
    ''' Método para limpar os atributos do objeto AlmoxarifadoBO
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly, bypassing the setters, so the change flag keeps its
        ' value. NoEdicaoObjeto, IcSincronizando and BDados are not reset.
        _cdAlmoxarifado = 0
        _cdPessoaUsuaria = 0
        ' Nothing assigned to a Boolean stores False.
        _icSincronizado = Nothing
        _nmAlmoxarifado = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Starts False for a new object. It is raised by the tracked setters and cleared only at
    ''' the end of _consultar.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Método para validar se as variáveis do objeto foram alteradas. 
    ''' True = Alterado, False= Não foi alterado.    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método para definir o objeto de banco de dados utilizado pelo objeto
    ''' </summary>
    ''' <param name="BDados">Objeto da conexão com o banco de dados</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replaces the database object used by later loads and saves, and by copies made with
        ' _clonarObjeto.
        _BDados = BDados
    End Sub

#End Region 'Métodos

End Class
