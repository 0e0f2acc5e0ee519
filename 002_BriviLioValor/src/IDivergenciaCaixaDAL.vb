''' <summary>
''' Declares CRUD and checksum operations for records keyed by CdCaixa and CdTipoDivergenciaCaixa.
''' Unlike most sibling contracts, no member takes a CdPessoaUsuaria argument.
''' </summary>
Public Interface IDivergenciaCaixaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to 0, and they follow the key order used by _obter, _excluir and
    ''' _existe.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Int32 = 0, Optional ByVal CdTipoDivergenciaCaixa As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCaixa As Int32, ByRef CdTipoDivergenciaCaixa As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    ''' <summary>
    ''' Checks a single DivergenciaCaixaBO. _validarCheckSumDeTabelaPAF is the table-wide
    ''' counterpart and takes only the database handle.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DivergenciaCaixaBO As DivergenciaCaixaBO) As Boolean

End Interface
