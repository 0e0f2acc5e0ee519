''' <summary>
''' Declares data access for electronic order slips keyed by CdPessoaUsuaria and
''' NoComandaEletronica. It covers lookup, filtered query, insert and update with a
''' ComandaEletronicaBO, delete, existence and a checksum number. Unlike most neighbouring
''' interfaces it declares no PAF checksum members.
''' </summary>
Public Interface IComandaEletronicaDAL


 Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

 ''' <summary>
 ''' Both filters default to 0, the same value a caller would pass for slip number 0.
 ''' </summary>
 Function _consultar(ByRef BDados As BancoDeDados,
                     Optional CdPessoaUsuaria As Integer = Nothing,
                     Optional NoComandaEletronica As Integer = Nothing) As Common.DbDataReader

 Function _obter(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoComandaEletronica As Integer) As Common.DbDataReader

 Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComandaEletronicaBO As ComandaEletronicaBO)

 Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComandaEletronicaBO As ComandaEletronicaBO)

 Sub _excluir(ByRef BDados As BancoDeDados,
              ByRef CdPessoaUsuaria As Integer,
              ByRef NoComandaEletronica As Integer)

 Function _existe(ByRef BDados As BancoDeDados,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef NoComandaEletronica As Integer) As Boolean

 Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef NoComandaEletronica As Integer) As Integer

End Interface
