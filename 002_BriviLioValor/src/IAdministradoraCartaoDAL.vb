' Declares data access for card administrators keyed by one code, with searches by name and by tax
' and registration identifiers. It adds a parallel set of person-record methods and PAF checksum
' update and validation at record and table level.
Imports System.Data.Common

Public Interface IAdministradoraCartaoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' String filters default to empty text and the code defaults to 0 as their unset values.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal CdIEstRg As String = "") As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer) As Integer

    ''' <summary>
    ''' _excluirPessoa is keyed by CdAdministradoraCartao but _existePessoa by CdPessoa, so callers
    ''' pass different identifiers to each.
    ''' </summary>
    Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)
    Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)
    Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer)
    Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)

    ''' <summary>
    ''' The table-level pair takes no record and covers the table as a whole, while the record-level
    ''' pair works from an AdministradoraCartaoBO.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoBO As AdministradoraCartaoBO) As Boolean

End Interface
