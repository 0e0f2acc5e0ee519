' Declares data access for loyalty administrator records keyed by one integer code, with a stored
' checksum per record and PAF checksum update and validation at record and table level.
Imports System.Data.Common

Public Interface IAdministradoraFidelidadeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The search filters only by code, and 0 is its unset value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraFidelidade As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Integer) As Integer
    ''' <summary>
    ''' Record-level update and validation take the whole AdministradoraFidelidadeBO, not just its
    ''' code, while the table-level pair takes only the database.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) As Boolean

End Interface
