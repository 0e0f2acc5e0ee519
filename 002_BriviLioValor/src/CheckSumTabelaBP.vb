' Holds one BancoDeDados and the calling user for a CheckSumTabelaBP, which the other parts read
' through BDados and usuarioVO. The public constructor builds the connection from the system
' module; the Friend constructor reuses a BancoDeDados a caller already owns, which is what lets
' the Friend _consultar and _obter run on that caller's open connection. The parameterless
' constructor throws, so a module must be given.
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Comum

Partial Public Class CheckSumTabelaBP

    ''' <summary>
    ''' Shared by every operation of this instance; methods open and close it per call instead of
    ''' keeping it open.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CheckSumTabelaBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module creates a BancoDeDados for that same module with an empty second
        ' argument; a module value not listed leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
            Case Comum.Enumerador.ModuloSistema.BI
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BI, "")
            Case Comum.Enumerador.ModuloSistema.Nfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Nfe, "")
            Case Comum.Enumerador.ModuloSistema.ControleFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleFiscal, "")
            Case Comum.Enumerador.ModuloSistema.PlanoContaEmpresaAnterior
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PlanoContaEmpresaAnterior, "")
            Case Comum.Enumerador.ModuloSistema.ControleCheckList
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleCheckList, "")
            Case Comum.Enumerador.ModuloSistema.ControleOrdemServico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleOrdemServico, "")
            Case Comum.Enumerador.ModuloSistema.Contador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contador, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Stores the caller's BancoDeDados itself, so this instance and the caller open, close and
    ''' transact on the same connection.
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

    Public Event AndamentoCheckSumTabela(ByVal DsAndamento As String)

End Class
