''' <summary>
''' Holds the database object and the user value object used for Sintegra work, together with two
''' small nested value classes for record data. An instance is built either from a system module,
''' for which the constructor creates a new BancoDeDados, or from a BancoDeDados handed in by code
''' in the same assembly. DefinirBDados can swap the database object later, and BDados always
''' returns whichever one was assigned last.
''' </summary>
Public Class SintegraBO


    Private _idConexaoCarregada As Integer
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Private _icFoiAtualizado As Boolean = False


#Region "VAlidar"
    Private Sub _validar()

    End Sub
#End Region


#Region "Construtores"

    ''' <summary>
    '''Construtor padrão que informa o módulo daque será instanciado à classe BO
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be created through a constructor that supplies a
        ' module or a database object.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    '''Construtor padrão que informa o módulo daque será instanciado à classe BO
    ''' é neste Construtor que será passado o VO de quem esta fazendo o acesso
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a new BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Is = Comum.Enumerador.ModuloSistema.ValorDistribuidora
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDistribuidora, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorGestor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestor, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPDV, "")

            Case Is = Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorXML
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorXML, "")

                'MÓDULOS Novos

            Case Is = Comum.Enumerador.ModuloSistema.ValorCliente
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCliente, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCTe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMDFe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorWindowsService
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWindowsService, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorDoctoElet
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDoctoElet, "")

        End Select

        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Skips the module switch and keeps the given BancoDeDados instead of having one created.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

    Public Sub Limpar()

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database object after construction, so later reads through BDados see the new
    ''' one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Class ObterValorProdutosSTVO

        Public Property NoSitTributaria() As String
            Get
                Return _NoSitTributaria
            End Get
            Set(ByVal value As String)
                _NoSitTributaria = value
            End Set
        End Property
        Private _NoSitTributaria As String

        ''' <summary>
        ''' The value is kept in a String field. A Decimal written here is turned into text by CStr
        ''' and parsed back by CDec, both using the current culture. For example, 12.5 is stored as
        ''' "12,5" under a comma-decimal culture and is read back as 12.5 only while the same
        ''' culture is in effect.
        ''' </summary>
        Public Property VlTotalItem() As Decimal
            Get
                Return CDec(_VlTotalItem)
            End Get
            Set(ByVal value As Decimal)
                _VlTotalItem = CStr(value)
            End Set
        End Property
        Private _VlTotalItem As String

    End Class

    ''' <summary>
    ''' Plain holder with no checks. NoImpressora is a String here, while the C114 record class
    ''' keeps a printer number as an Integer, so values moved between them need converting.
    ''' </summary>
    Class Registro60CFSintegraVO
        Private _DtMovimento As DateTime
        Private _NoSerie As String
        Private _NoImpressora As String
        Private _QtContReducoes As Decimal


        Public Property DtMovimento() As DateTime
            Get
                Return _DtMovimento
            End Get
            Set(ByVal Value As DateTime)
                _DtMovimento = Value
            End Set
        End Property

        Public Property NoSerie() As String
            Get
                Return _NoSerie
            End Get
            Set(ByVal Value As String)
                _NoSerie = Value
            End Set
        End Property

        Public Property NoImpressora() As String
            Get
                Return _NoImpressora
            End Get
            Set(ByVal Value As String)
                _NoImpressora = Value
            End Set
        End Property

        Public Property QtContReducoes() As Decimal
            Get
                Return _QtContReducoes
            End Get
            Set(ByVal Value As Decimal)
                _QtContReducoes = Value
            End Set
        End Property
    End Class

End Class
