' Declares data access for user records keyed by the pair CdPessoaUsuaria and CdUsuario, plus PAF
' checksum members and a few user-specific operations. The standard members pass the BancoDeDados
' and the keys ByRef, so an implementer can reassign the caller's variables. The later members
' take keys ByVal and leave the caller's variables untouched. _obterVariavelDeAmbienteDoUsuario
' and _salvarVariavelDeAmbienteDoUsuario form a String read-and-save pair on the same two-part
' key.
Imports System.Data.Common

Public Interface IUsuarioDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdUsuario As Integer = 0, Optional NmUsuario As String = "", Optional CdFuncionario As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As DbDataReader

    ''' <summary>
    ''' Looks a user up by NmUsuario and CdFuncionario instead of CdUsuario, which suits callers
    ''' that hold the name but not the numeric code.
    ''' </summary>
    Function _obterUsuario(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NmUsuario As String, ByRef CdFuncionario As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As Integer

#End Region

#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef UsuarioBO As UsuarioBO) As Boolean

#End Region

#Region "Desenvolvimento"

    Function _obterNomeEUsuarioAtravesDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader


#End Region

    ''' <summary>
    ''' In Visual Basic, parameters with neither ByVal nor ByRef are passed ByVal, so the two codes
    ''' here are copies the implementer cannot change for the caller.
    ''' </summary>
    Function _verificarSeUsuarioTemPermisaoDeAlterarCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFuncionario As Integer) As Boolean


    Function _obterVariavelDeAmbienteDoUsuario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdUsuario As Integer) As String


    Sub _salvarVariavelDeAmbienteDoUsuario(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdUsuario As Integer, ByVal DsVariavelDeAmbiente As String)

End Interface
