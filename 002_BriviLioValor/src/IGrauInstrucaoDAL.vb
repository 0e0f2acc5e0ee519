''' <summary>
''' Declares the data access for education levels, keyed by a Byte CdGrauInstrucao, with CRUD,
''' existence, a checksum-number read and PAF checksum upkeep. No member takes a company code.
''' </summary>
Public Interface IGrauInstrucaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' Since the key is a Byte, codes range from 0 to 255. The default Constantes.CdInexistente is
  ''' converted to Byte, so it must fit in that range.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrauInstrucao As Byte = Constantes.CdInexistente) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO) As Boolean
End Interface
