''' <summary>
''' Declares persistence for records keyed by CdAbastecimento and CdPessoaUsuaria, with identifier,
''' query, fetch, write, delete, existence and checksum-number calls. Unlike several neighbouring
''' contracts, it declares no checksum refresh or validation methods.
''' </summary>
Public Interface IDescontoFidelidadeAdministradoraAbastecimentoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Also filters by CdDescontoFidelidadeAdministradora, which is not part of the key that
    ''' _obter, _excluir and _existe take.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Int32 = 0, Optional ByVal CdDescontoFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
End Interface
