Imports System.Data.Common
''' <summary>
''' Contract for ContratoAdministradoraCartao records. The key is CdAdministradoraCartao plus
''' CdPessoaUsuaria, and the same pair identifies a record in _obter, _excluir, _existe and
''' _obterNoCheckSum.
''' </summary>
Public Interface IContratoAdministradoraCartaoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' The record-level checksum members take the whole ContratoAdministradoraCartaoBO, while the
    ''' table-level ones take only BDados, so a table check needs no record in hand. Both validators
    ''' return a Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO) As Boolean

End Interface
