''' <summary>
''' Gives CargaFila rows the same contract shape as ICarCobDAL. CdCargaFila with CdPessoaUsuaria
''' identifies a row for _obter, _excluir, _existe and _obterNoCheckSum, and _consultar takes both
''' as optional filters. Every key and CargaFilaBO travels ByRef, and the checksum members form
''' matching _atualizar and _validar pairs.
''' </summary>
Public Interface ICargaFilaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to 0, so an explicit 0 cannot be told apart from an omitted argument.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCargaFila As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO) As Boolean
End Interface
