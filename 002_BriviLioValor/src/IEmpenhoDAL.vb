''' <summary>
''' Purchase commitments are keyed by CdCliente, CdPessoaUsuaria and the string IdEmpenho. _obter,
''' _excluir, _existe and _obterNoCheckSum need all three.
''' </summary>
Public Interface IEmpenhoDAL
    ''' <summary>
    ''' Takes only the database handle, so its Integer result cannot depend on any key. BDados is
    ''' ByRef here and in every member, so an implementation may replace the caller's reference.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' An omitted NoSituacao arrives as 0, indistinguishable from an explicit 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtEmissaoInicial As Date = #12:00:00 AM#, Optional ByVal DtEmissaoFinal As Date = #12:00:00 AM#, Optional ByVal IdEmpenho As String = "", Optional ByVal NoSituacao As Int32 = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' Returns an open DbDataReader, as _consultar does. The caller owns the reader and must close
    ''' or dispose it.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String) As Data.Common.DbDataReader
    ''' <summary>
    ''' EmpenhoBO is passed ByRef here and in every member that takes it, so an implementation may
    ''' reassign the caller's variable.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef IdEmpenho As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String) As Integer

    ''' <summary>
    ''' This record-level method takes the EmpenhoBO, while the table-level pair below takes only
    ''' the database handle.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO) As Boolean

End Interface
