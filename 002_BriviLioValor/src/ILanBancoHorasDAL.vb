''' <summary>
''' Interface de acesso a dados do objeto LanBancoHoras.
''' </summary>
Public Interface ILanBancoHorasDAL

    ''' <summary>
    ''' Takes only BDados and no key values, so the Integer it returns cannot depend on any
    ''' employee, user or date that the caller supplies.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Every filter is Optional. An omitted DtLancamento arrives as Date.MinValue and an omitted
    ''' Integer arrives as 0, so an explicit 0 looks the same as leaving the filter out. The
    ''' DbDataReader passes to the caller, who must close it, for example with a Using block.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdFuncionario As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal DtLancamento As Date = Nothing,
                        Optional ByVal NoLancamentoBancoHoras As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' The four key parameters repeat in this same order in _excluir, _existe and _obterNoCheckSum,
    ''' so a change to the key must touch all four and every implementing class. Because they are
    ''' ByRef, an implementation can write new values back into the caller's variables.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdFuncionario As Integer,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef DtLancamento As Date,
                    ByRef NoLancamentoBancoHoras As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanBancoHorasBO As LanBancoHorasBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanBancoHorasBO As LanBancoHorasBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdFuncionario As Integer,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef DtLancamento As Date,
                 ByRef NoLancamentoBancoHoras As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdFuncionario As Integer,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef DtLancamento As Date,
                     ByRef NoLancamentoBancoHoras As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdFuncionario As Integer,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef DtLancamento As Date,
                              ByRef NoLancamentoBancoHoras As Integer) As Integer

    ''' <summary>
    ''' The record-level checksum members take the whole LanBancoHorasBO, while the table-level pair
    ''' takes only BDados. Each validate call reports only a Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanBancoHorasBO As LanBancoHorasBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanBancoHorasBO As LanBancoHorasBO) As Boolean

End Interface
