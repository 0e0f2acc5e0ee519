' Declares data access for InsumoProducao rows keyed by CdPessoaUsuaria, CdProduto and
' CdProdutoInsumo. That triple is required by the read, delete, existence and checksum-number
' members, and each part is an optional query filter defaulting to 0. Maintenance goes through
' InsumoProducaoBO, with no PAF checksum members. Because CdProduto and CdProdutoInsumo are both
' Integer, swapping them still compiles.
Option Explicit On
Option Strict On

Public Interface IInsumoProducaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0,
                      Optional ByVal CdProdutoInsumo As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef InsumoProducaoBO As InsumoProducaoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef InsumoProducaoBO As InsumoProducaoBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProdutoInsumo As Integer) As Integer
End Interface
