''' <summary>
''' Contract for web services, keyed by IdServicoWeb. _consultar can also filter by IdCliente, and
''' omitted filters arrive as 0.
''' </summary>
Public Interface IServicoWebDAL
    ''' <summary>
    ''' Takes only the database handle, so its Integer result cannot depend on any single web
    ''' service.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdServicoWeb As Integer = 0,
                        Optional ByVal IdCliente As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key is passed ByRef, so an implementation may reassign the caller's variable; the
    ''' returned DbDataReader is disposable and should be closed once read.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdServicoWeb As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ServicoWebBO As ServicoWebBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ServicoWebBO As ServicoWebBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdServicoWeb As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdServicoWeb As Integer) As Boolean
    ''' <summary>
    ''' Yields a single Integer for the key instead of a reader.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdServicoWeb As Integer) As Integer
End Interface
