' Declares data access for GrupoProdutoTef rows keyed by one Integer code: identifier lookup,
' query and single-row read as DbDataReader, maintenance through GrupoProdutoTefBO, and existence
' and checksum-number reads, with no PAF checksum update or validation members.
Option Explicit On
Option Strict On

Public Interface IGrupoProdutoTefDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProdutoTef As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoProdutoTefBO As GrupoProdutoTefBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoProdutoTefBO As GrupoProdutoTefBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoProdutoTef As Integer) As Integer

End Interface
