' Loyalty-programme administrator rows are found by user-person code and programme code. Alongside
' the standard CRUD members there is one extra Boolean check made per user-person.
Imports System.Data.Common

Partial Public Interface IProgramaFidelidadeAdministradoraDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdTipoRecebimento is a Byte, so it holds only 0 to 255. Like the other numeric filters it
    ''' defaults to 0, and the string filters default to empty.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraFidelidade As Integer = 0, Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal DsSenhaEmpresaUsuariaCripto As String = "", Optional ByVal NmProgramaFidelidadeAdministradora As String = "", Optional ByVal NoProtocoloAutorizacao As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Integer
#End Region

    ''' <summary>
    ''' Only the user-person code is taken, ByVal and with no programme code, and a Boolean is
    ''' returned, so the answer covers a whole user-person rather than one programme.
    ''' </summary>
    Function _verificarSeAcumulaBeblue(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Boolean
End Interface
