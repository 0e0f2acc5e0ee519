''' <summary>
''' Declares the data access for holidays, keyed by DtFeriado alone, with CRUD, existence, a
''' checksum-number read and PAF checksum upkeep. No member takes CdPessoaUsuaria, so the data is
''' not split by company.
''' </summary>
Public Interface IFeriadoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' An omitted date arrives as Date.MinValue, the same value the language gives an unset Date
  ''' variable.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DtFeriado As Date = #1/1/0001#) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef DtFeriado As Date) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef DtFeriado As Date)
  Function _existe(ByRef BDados As BancoDeDados, ByRef DtFeriado As Date) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef DtFeriado As Date) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FeriadoBO As FeriadoBO) As Boolean
End Interface
