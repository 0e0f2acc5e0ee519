''' <summary>
''' Declares data access for CartaoFidelidade rows keyed by CdCartaoFidelidade alone. Unlike the
''' other DAL contracts here, no member takes CdPessoaUsuaria. _obterNoCheckSum is the only checksum
''' member, with no PAF update or validate pair.
''' </summary>
Public Interface ICartaoFidelidadeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCartaoFidelidade As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal NmPortador As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCartaoFidelidade As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaoFidelidadeBO As CartaoFidelidadeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaoFidelidadeBO As CartaoFidelidadeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCartaoFidelidade As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCartaoFidelidade As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCartaoFidelidade As Integer) As Integer
End Interface
