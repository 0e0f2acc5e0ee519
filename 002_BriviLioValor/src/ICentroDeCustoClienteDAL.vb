''' <summary>
''' Declares data access for per-client cost centre records, keyed by CdCentroDeCustoCliente,
''' CdCliente and CdPessoaUsuaria in that order across _obter, _excluir, _existe and
''' _obterNoCheckSum. Inserts and updates take a CentroDeCustoClienteBO, and _consultar returns an
''' open DbDataReader that the caller must close.
''' </summary>
Public Interface ICentroDeCustoClienteDAL

   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' In Visual Basic an Optional Integer set to Nothing takes the value 0. So 0 doubles as the
   ''' omitted value for CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria and
   ''' NoModoControleFornecimento, and a real 0 cannot be told apart from it.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional CdCentroDeCustoCliente As Integer = Nothing,
                       Optional CdCliente As Integer = Nothing,
                       Optional CdPessoaUsuaria As Integer = Nothing,
                       Optional NmCentroDeCustoCliente As String = "",
                       Optional NoModoControleFornecimento As Integer = Nothing) As Common.DbDataReader

   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef CdCentroDeCustoCliente As Integer,
                   ByRef CdCliente As Integer,
                   ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

   Sub _incluir(ByRef BDados As BancoDeDados, ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef CentroDeCustoClienteBO As CentroDeCustoClienteBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef CdCentroDeCustoCliente As Integer,
                ByRef CdCliente As Integer,
                ByRef CdPessoaUsuaria As Integer)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef CdCentroDeCustoCliente As Integer,
                    ByRef CdCliente As Integer,
                    ByRef CdPessoaUsuaria As Integer) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef CdCentroDeCustoCliente As Integer,
                             ByRef CdCliente As Integer,
                             ByRef CdPessoaUsuaria As Integer) As Integer
End Interface
