''' <summary>
''' Declares persistence for rows keyed by CdPessoaUsuaria, NoErro and NoSequencia, with identifier,
''' query, fetch, write, delete, existence and checksum-number calls, but no checksum refresh or
''' validation.
''' </summary>
Public Interface IErroAndamentoFechamentoDiarioDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' All three filters default to 0, and their order matches the key order used by _obter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoErro As Int32 = 0, Optional ByVal NoSequencia As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoErro As Int32, ByRef NoSequencia As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoErro As Integer, ByRef NoSequencia As Integer) As Integer

End Interface
