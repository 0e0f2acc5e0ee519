''' <summary>
''' Declares data access for BandeiraCartao records keyed by CdBandeiraCartao and CdPessoaUsuaria.
''' _consultar can also filter by NmBandeiraCartao, NoTipoBandeiraCartao and CdAdministradoraCartao,
''' and its Int32 filters default to 0. Besides the usual members and the per-record and per-table
''' PAF checksum members, it declares two more. _alterarLancamentoBandeiraCartao takes both key
''' values by value. _existeExtratoEletronicoParaBandeira is a Boolean check that also takes a
''' DtCreditoBanco date. That check lists CdPessoaUsuaria before CdBandeiraCartao, the reverse of
''' _alterarLancamentoBandeiraCartao, so positional calls must follow each signature.
''' </summary>
Public Interface IBandeiraCartaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
    Function _consultar(
            ByRef BDados As BancoDeDados,
            Optional CdBandeiraCartao As Int32 = Nothing,
            Optional CdPessoaUsuaria As Int32 = Nothing,
            Optional NmBandeiraCartao As String = "",
            Optional NoTipoBandeiraCartao As Int32 = Nothing,
            Optional CdAdministradoraCartao As Int32 = Nothing) As Common.DbDataReader
    Function _obter(
            ByRef BDados As BancoDeDados,
            ByRef CdBandeiraCartao As Int32,
            ByRef CdPessoaUsuaria As Int32
                    ) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BandeiraCartaoBO As BandeiraCartaoBO) As Boolean
    Sub _alterarLancamentoBandeiraCartao(ByRef BDados As BancoDeDados, CdBandeiraCartao As Integer, CdPessoaUsuaria As Integer)
    Function _existeExtratoEletronicoParaBandeira(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBandeiraCartao As Integer, DtCreditoBanco As Date) As Boolean
End Interface
