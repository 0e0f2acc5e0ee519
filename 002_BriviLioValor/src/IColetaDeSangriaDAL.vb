''' <summary>
''' Cash-withdrawal collections, keyed by CdPessoaUsuaria and NoColetaDeSangria.
''' </summary>
Public Interface IColetaDeSangriaDAL


 ''' <summary>
 ''' _consultarIdentificador takes only the BancoDeDados and returns an Integer.
 ''' </summary>
 Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

 ''' <summary>
 ''' DtColetaSangria defaults to Date.MinValue, not a null, and the Integer filters default to 0.
 ''' </summary>
 Function _consultar(ByRef BDados As BancoDeDados,
                     Optional CdPessoaUsuaria As Integer = Nothing,
                     Optional NoColetaDeSangria As Integer = Nothing,
                     Optional NoLanCcBancaria As Integer = Nothing,
                     Optional DtColetaSangria As Date = Nothing) As Common.DbDataReader

 ''' <summary>
 ''' Key-based members take CdPessoaUsuaria before NoColetaDeSangria, both ByRef Integer, so
 ''' reversed arguments still compile without error.
 ''' </summary>
 Function _obter(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoColetaDeSangria As Integer) As Common.DbDataReader

 ''' <summary>
 ''' _incluir and _alterar take the ColetaDeSangriaBO instead of key values; NoLanCcBancaria is a
 ''' _consultar filter only, never part of the key.
 ''' </summary>
 Sub _incluir(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO)

 Sub _alterar(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO)

 Sub _excluir(ByRef BDados As BancoDeDados,
              ByRef CdPessoaUsuaria As Integer,
              ByRef NoColetaDeSangria As Integer)

 Function _existe(ByRef BDados As BancoDeDados,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef NoColetaDeSangria As Integer) As Boolean

 ''' <summary>
 ''' Shares the two-part key with _obter and _existe but returns an Integer rather than a reader or
 ''' Boolean.
 ''' </summary>
 Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef NoColetaDeSangria As Integer) As Integer

 ''' <summary>
 ''' The record-level update and validate members take a ColetaDeSangriaBO, the table-level pair
 ''' only the BancoDeDados; validation returns a Boolean.
 ''' </summary>
 Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO)
 Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
 Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
 Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ColetaDeSangriaBO As ColetaDeSangriaBO) As Boolean
End Interface
