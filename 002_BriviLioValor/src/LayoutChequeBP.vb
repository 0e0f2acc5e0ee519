' Holds the state that every other part of LayoutChequeBP uses: a BancoDeDados chosen from the
' system module, and the UsuarioVO passed to the access check. The parameterless constructor
' always throws. An instance therefore comes either from the public constructor, which builds a
' new BancoDeDados for the module, or from the Friend constructor, which reuses a BancoDeDados the
' caller already owns.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

Partial Public Class LayoutChequeBP


    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoLayoutCheque(ByVal DsAndamento As String)

    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LayoutChequeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument. A module value not listed in the Select Case leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.eTax
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eTax, "")
            Case Comum.Enumerador.ModuloSistema.OnMed
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OnMed, "")
            Case Comum.Enumerador.ModuloSistema.SysPharma
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SysPharma, "")
            Case Comum.Enumerador.ModuloSistema.Transporte
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Transporte, "")
            Case Comum.Enumerador.ModuloSistema.HelpDesk
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.HelpDesk, "")
            Case Comum.Enumerador.ModuloSistema.Roteirizador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Roteirizador, "")
            Case Comum.Enumerador.ModuloSistema.eSocial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.eSocial, "")
            Case Comum.Enumerador.ModuloSistema.Holerite
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Holerite, "")
            Case Comum.Enumerador.ModuloSistema.ExtensnlWhatsApp
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ExtensnlWhatsApp, "")
            Case Comum.Enumerador.ModuloSistema.Habilitacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Habilitacao, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Sharing the caller's BancoDeDados lets the Friend methods of this class run on a connection,
    ''' and a transaction, that the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
End Class
