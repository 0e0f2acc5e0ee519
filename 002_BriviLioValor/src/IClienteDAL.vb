''' <summary>
''' Declares data access for client records keyed by CdCliente and CdPessoaUsuaria. Alongside these
''' sit a pessoa group keyed by CdCliente alone and a set of credit members. _incluir, _alterar,
''' _incluirPessoa and _alterarPessoa all take a ClienteBO, so one business object feeds both the
''' client writes and the pessoa writes. Lookups by CgcCpf, by pessoa code and by credit situation
''' return readers the caller must close.
''' </summary>
Public Interface IClienteDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Every filter is Optional, with Integer codes defaulting to 0 and texts to "". The
    ''' implementation therefore cannot tell an explicit 0 or "" from an omitted argument.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdCliente As Integer = Nothing,
                        Optional CdPessoaUsuaria As Integer = Nothing,
                        Optional NmCliente As String = "",
                        Optional CdCgcCpf As String = "",
                        Optional CdTelefone As String = "") As Common.DbDataReader

    ''' <summary>
    ''' Both codes are required and ByVal here, unlike the Optional filters of _consultar.
    ''' </summary>
    Function _consultarVinculoCliente(ByRef BDados As BancoDeDados,
                        ByVal CdPessoaUsuaria As Integer,
                        ByVal CdCliente As Integer) As Common.DbDataReader

    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdCliente As Integer,
                    ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdCliente As Integer,
                 ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdCliente As Integer,
                     ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdCliente As Integer,
                              ByRef CdPessoaUsuaria As Integer) As Integer

    'FUnções de Manipulação da tabela pessoa
    Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)
    ''' <summary>
    ''' _excluirPessoa and _existePessoa take only CdCliente, without CdPessoaUsuaria, so the pessoa
    ''' key is narrower than the client key used by _excluir and _existe.
    ''' </summary>
    Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)
    Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer)
    Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer) As Boolean
    ''' <summary>
    ''' Takes CdFuncionario as a ByRef String, while CdCliente, CdPessoa and CdPessoaUsuaria are
    ''' Integers elsewhere in this interface, and returns an Integer.
    ''' </summary>
    Function _obterCarCobDocliente(ByRef BDados As BancoDeDados, ByRef CdFuncionario As String) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ClienteBO As ClienteBO) As Boolean

    ''' <summary>
    ''' All four filters are required here, including NoSituacaoCredito, whereas every filter of
    ''' _consultar is Optional.
    ''' </summary>
    Function _consultarCliente(ByRef BDados As BancoDeDados,
                               ByVal CdPessoaUsuaria As Integer,
                               ByVal NmCliente As String,
                               ByVal CdCgcCpf As String,
                               ByVal NoSituacaoCredito As Integer
                               ) As Common.DbDataReader

    Function _consultarCreditoCliente(ByRef BDados As BancoDeDados,
                                ByVal CdPessoaUsuaria As Integer,
                               ByVal CdCliente As Integer,
                               ByVal CdCgcCpf As String,
                               ByVal NoSituacaoCredito As Integer
                               ) As Common.DbDataReader

    ''' <summary>
    ''' Sets NoSituacaoCredito and VlLimite in one call for a single client. VlLimite is a Decimal,
    ''' so the limit stays exact in base ten rather than picking up binary floating-point error.
    ''' </summary>
    Sub _alterarCreditoDoCliente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal NoSituacaoCredito As Integer, ByVal VlLimite As Decimal)

    Function _obterPessoa(ByRef BDados As BancoDeDados,
                          ByRef CdPessoa As Integer) As Common.DbDataReader

    Function _obterClientePeloCgcCpf(ByRef BDados As BancoDeDados,
                                    ByRef CdCgcCpf As String) As Common.DbDataReader

    ''' <summary>
    ''' Returns an Integer rather than a Boolean, so the result can carry more than two outcomes.
    ''' </summary>
    Function _VerificarSeClientePodeReceberBrinde(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As Integer



End Interface
