' Builds a holder for a BancoDeDados instance and a user object, chosen when the object is
' constructed and never changed afterwards. The public constructor creates a BancoDeDados for the
' given system module. The Friend constructor takes an existing BancoDeDados instead. Both
' read-only properties return the stored values, and the AndamentoLmcEmAndamento event is declared
' for subscribers.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Controlador

Partial Public Class LmcEmAndamentoBP


    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoLmcEmAndamento As AndamentoLmcEmAndamentoEventHandler

    Public Sub New()
        ' Construction without a module always throws, so every instance must get its database
        ' object through one of the other constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LmcEmAndamentoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module creates a BancoDeDados for that same module with an empty second
        ' argument; a module not listed leaves _BDados as Nothing, and BDados then returns
        ' Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")
            Case Comum.Enumerador.ModuloSistema.Ativos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ativos, "")
            Case Comum.Enumerador.ModuloSistema.BPe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPe, "")
            Case Comum.Enumerador.ModuloSistema.DFeBusca
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFeBusca, "")
            Case Comum.Enumerador.ModuloSistema.DFeDownloadXml
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFeDownloadXml, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.DFeConexao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFeConexao, "")

        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an already created BancoDeDados instead of building one
    ''' from a module value.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


End Class
