''' <summary>
''' Declares the data-access contract for product natures keyed by CdNatureza. It covers a query by
''' code or name, a keyed read, insert, update, delete, an existence test, and checksum upkeep and
''' validation per record and per table.
''' </summary>
Public Interface INaturezaProdutoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to 0 or the empty string, so code 0 cannot be searched for explicitly.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdNatureza As Integer = 0, _
                        Optional NmNatureza As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNatureza As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NaturezaProdutoBO As NaturezaProdutoBO) As Boolean
    ''' <summary>
    ''' Unlike the other keyed methods, CdNatureza is passed ByVal here, and the method returns a
    ''' String rather than a reader.
    ''' </summary>
    Function _obterNoSitTributaria(ByRef BDados As BancoDeDados, CdNatureza As Integer) As String
End Interface
