''' <summary>
''' Declares the data-access contract for boleto portfolio records, keyed by five Integers:
''' CdAgencia, CdBanco, CdCarteiraBoleto, CdConta and CdPessoaUsuaria. _obter, _excluir, _existe and
''' _obterNoCheckSum all take that key in the same alphabetical order, while _incluir and _alterar
''' take a CarteiraBoletoBO. Because the five key parts share one type, a swapped argument compiles
''' without warning, so named arguments are the safer way to call them.
''' </summary>
Public Interface ICarteiraBoletoDAL

   ''' <summary>
   ''' Unlike the _consultarIdentificador of the other interfaces here, this one requires a
   ''' CdCarteiraBoleto, as does the database-number variant below it.
   ''' </summary>
   Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdCarteiraBoleto As Integer) As Integer

   Function _consultarIdentificadorComNumeroDoBancoDeDados(ByRef BDados As BancoDeDados, ByVal CdCarteiraBoleto As Integer) As Integer

   ''' <summary>
   ''' The Integer filters declared "= Nothing" default to 0. IcAtiva defaults to -1 instead, so
   ''' that 0 remains a value a caller can pass on purpose.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional ByVal CdAgencia As Integer = Nothing,
                       Optional ByVal CdBanco As Integer = Nothing,
                       Optional ByVal CdCarteiraBoleto As Integer = Nothing,
                       Optional ByVal CdConta As Integer = Nothing,
                       Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                       Optional ByVal DsNumeroConvenio As String = "",
                       Optional ByVal IcAtiva As Integer = -1,
                       Optional ByVal NmCarteiraBoleto As String = "",
                       Optional ByVal NoProximoNossoNumero As Integer = Nothing,
                       Optional ByVal NoTipoArquivoRemessaERetorno As Integer = Nothing) As Common.DbDataReader

   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdAgencia As Integer,
                   ByRef CdBanco As Integer,
                   ByRef CdCarteiraBoleto As Integer,
                   ByRef CdConta As Integer,
                   ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

   Sub _incluir(ByRef BDados As BancoDeDados, ByRef CarteiraBoletoBO As CarteiraBoletoBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef CarteiraBoletoBO As CarteiraBoletoBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdAgencia As Integer,
                ByRef CdBanco As Integer,
                ByRef CdCarteiraBoleto As Integer,
                ByRef CdConta As Integer,
                ByRef CdPessoaUsuaria As Integer)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdAgencia As Integer,
                    ByRef CdBanco As Integer,
                    ByRef CdCarteiraBoleto As Integer,
                    ByRef CdConta As Integer,
                    ByRef CdPessoaUsuaria As Integer) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdAgencia As Integer,
                             ByRef CdBanco As Integer,
                             ByRef CdCarteiraBoleto As Integer,
                             ByRef CdConta As Integer,
                             ByRef CdPessoaUsuaria As Integer) As Integer
End Interface
