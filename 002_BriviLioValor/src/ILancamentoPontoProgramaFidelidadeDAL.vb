''' <summary>
''' Interface de acesso a dados do objeto LancamentoPontoProgramaFidelidade.
''' </summary>
Public Interface ILancamentoPontoProgramaFidelidadeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Integer and Byte filters default to 0, String filters default to "", and Date filters
    ''' default to Date.MinValue. HrLancamentoInicial and HrLancamentoFinal are typed as Date.
    ''' CdTipoNF is a Byte here but an Integer in the lookups below, so passing such an Integer here
    ''' needs CByte under Option Strict On, and a value such as 300 throws OverflowException.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdAbastecimento As Integer = 0,
                        Optional ByVal CdFuncionario As Integer = 0,
                        Optional ByVal CdClienteFidelidade As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdTipoNF As Byte = 0,
                        Optional ByVal DsLancamentoPontoProgramaFidelidade As String = "",
                        Optional ByVal CdVeiculo As String = "",
                        Optional ByVal DtEmissaoInicial As Date = Nothing,
                        Optional ByVal DtEmissaoFinal As Date = Nothing,
                        Optional ByVal HrLancamentoInicial As Date = Nothing,
                        Optional ByVal HrLancamentoFinal As Date = Nothing,
                        Optional ByVal NoCupomFiscal As Integer = 0,
                        Optional ByVal NoImpressora As Byte = 0,
                        Optional ByVal NoLancamentoPontoProgramaFidelidade As Integer = 0,
                        Optional ByVal NoModoIdentificacao As Integer = 0,
                        Optional ByVal NoNota As Integer = 0,
                        Optional ByVal NoOperacao As Integer = 0,
                        Optional ByVal NoResgateProgramaFidelidade As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' A single number addresses a record here and in _excluir, _existe and _obterNoCheckSum, with
    ''' no CdPessoaUsuaria in the key.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef NoLancamentoPontoProgramaFidelidade As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef NoLancamentoPontoProgramaFidelidade As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef NoLancamentoPontoProgramaFidelidade As Integer) As Boolean

    ''' <summary>
    ''' This interface declares no PAF checksum update or validate members, only this checksum read.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef NoLancamentoPontoProgramaFidelidade As Integer) As Integer

    ''' <summary>
    ''' Takes CdContaFidelidade, a code that no other member of this interface uses, and returns an
    ''' Integer.
    ''' </summary>
    Function _atualizaSaldoLancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados,
                                                             ByVal CdContaFidelidade As Integer) As Integer

    ''' <summary>
    ''' CdVeiculo is ByRef here, so an implementation can change the caller's String. In
    ''' _lancamentoPontoProgramaFidelidade the same value is passed ByVal.
    ''' </summary>
    Function _consultarSaldoProgramaFidelidadePorPlaca(ByRef BDados As BancoDeDados,
                                                       ByRef CdVeiculo As String) As Decimal

    Function _lancamentoProgramaFidelidadePorVeiculo(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal CdTipoNF As Integer,
                                                     ByVal NoNota As Integer,
                                                     ByVal DtEmissao As Date) As Common.DbDataReader

    ''' <summary>
    ''' Returns a DbDataReader, not a Boolean, so the caller learns the answer by reading rows and
    ''' must then close the reader.
    ''' </summary>
    Function _verificaSeHouveRegistroDePontosParaEssaNota(ByRef BDados As BancoDeDados,
                                                          ByVal CdPessoaUsuaria As Integer,
                                                          ByVal CdTipoNF As Integer,
                                                          ByVal NoNota As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Selects by CdVeiculo and a required date range, and takes no CdPessoaUsuaria.
    ''' </summary>
    Function _lancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados,
                                                ByVal CdVeiculo As String,
                                                ByVal DtInicial As Date,
                                                ByVal DtFinal As Date) As Common.DbDataReader

End Interface
