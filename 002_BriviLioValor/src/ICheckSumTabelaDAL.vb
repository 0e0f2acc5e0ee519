''' <summary>
''' Declares data access for rows keyed by a single table name, so _obter, _excluir, _existe and
''' _obterNoCheckSum each take just NmTabela after the connection. It repeats the PAF checksum group
''' found on the other DAL interfaces, applied here to CheckSumTabelaBO records.
''' </summary>
Public Interface ICheckSumTabelaDAL

   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Leaving NmTabela at its "" default is the only way to call _consultar without naming a table.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional NmTabela As String = "") As Common.DbDataReader

   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef NmTabela As String) As Common.DbDataReader

   Sub _incluir(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef NmTabela As String)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef NmTabela As String) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef NmTabela As String) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CheckSumTabelaBO As CheckSumTabelaBO) As Boolean
End Interface
