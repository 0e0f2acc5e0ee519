''' <summary>
''' Declares data access for CidadeBO records identified by a single Integer CdCidade, with every
''' member taking the BancoDeDados ByRef as its first argument. Reads return a DbDataReader, writes
''' pass the whole CidadeBO, and checksum members work either on one record or on the whole table.
''' </summary>
Public Interface ICidadeDAL

   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' CdCidade and CdUF default to 0 through Nothing, so filtering on code 0 cannot be told apart
   ''' from omitting the filter.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional ByVal CdCidade As Integer = Nothing,
                       Optional ByVal CdUF As Integer = Nothing,
                       Optional ByVal NmCidade As String = "",
                       Optional ByVal DsSiglaUF As String = "") As Common.DbDataReader

   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdCidade As Integer) As Common.DbDataReader

   Sub _incluir(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdCidade As Integer)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdCidade As Integer) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdCidade As Integer) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) As Boolean
End Interface
