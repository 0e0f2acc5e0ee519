' Holds the database handle and calling user for client operations, chosen by system module or
' passed in directly. The public constructor opens a BancoDeDados for the named module, while the
' Friend one reuses a handle that already exists. Both constructors store the user object, and the
' read-only properties expose both values to the other members of the partial class. An instance
' therefore always starts from one of these two constructors.
Imports BriviLio.Valor.Comum

Partial Public Class ClienteBP

    ''' <summary>
    ''' Set only in a constructor and never replaced afterwards, so every operation through this
    ''' instance uses the same database handle.
    ''' </summary>
    Private _BDados As BriviLio.Valor.Comum.BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Private _usuarioSistemaVO As BriviLio.Valor.Comum.UsuarioVO

    Public Sub New()
        ' Always throws, so no ClienteBP can exist without a module or a database handle.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ClienteBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a new BancoDeDados for that same module, with an empty second
        ' argument. A module value that no Case lists leaves _BDados as Nothing, but the user is
        ' still stored.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.RH
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RH, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")
            Case Enumerador.ModuloSistema.BRP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BRP, "")
            Case Enumerador.ModuloSistema.ECD
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECD, "")
            Case Enumerador.ModuloSistema.CONTAS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTAS, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend, so only code in this assembly can pass in a BancoDeDados it already holds instead of
    ''' opening a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region " Eventos "
    ''' <summary>
    ''' Subscribers receive client-progress notifications here, with arguments set by
    ''' AndamentoClienteEventHandler.
    ''' </summary>
    Public Event AndamentoCliente As AndamentoClienteEventHandler

#End Region

End Class
