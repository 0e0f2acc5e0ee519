''' <summary>
''' Re-presented cheques, keyed by CdDevolucao and CdPessoaUsuaria.
''' </summary>
Public Interface IChequeReapresentadoDAL


  ''' <summary>
  ''' _consultarIdentificador needs only the BancoDeDados and returns an Integer.
  ''' </summary>
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' DtDeposito defaults to Date.MinValue and VlCheque defaults to 0D. A cheque value of 0
  ''' therefore cannot be told apart from an omitted value.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional CdDevolucao As Integer = Nothing,
                      Optional CdPessoaUsuaria As Integer = Nothing,
                      Optional DtDeposito As Date = Nothing,
                      Optional VlCheque As Decimal = Nothing) As Common.DbDataReader

  ''' <summary>
  ''' Every key-based member takes CdDevolucao and CdPessoaUsuaria in that order, both ByRef
  ''' Integer, so passing them swapped still compiles without error.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados,
                  ByRef CdDevolucao As Integer,
                  ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

  ''' <summary>
  ''' _incluir and _alterar receive the whole ChequeReapresentadoBO ByRef rather than the two key
  ''' values.
  ''' </summary>
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)

  Sub _excluir(ByRef BDados As BancoDeDados,
               ByRef CdDevolucao As Integer,
               ByRef CdPessoaUsuaria As Integer)

  Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdDevolucao As Integer,
                   ByRef CdPessoaUsuaria As Integer) As Boolean

  ''' <summary>
  ''' Takes the same two-part key as _obter and _existe but yields an Integer instead of a reader or
  ''' a Boolean.
  ''' </summary>
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdDevolucao As Integer,
                            ByRef CdPessoaUsuaria As Integer) As Integer

  ''' <summary>
  ''' The record-level update and validate members take a ChequeReapresentadoBO, while the
  ''' table-level pair takes only the BancoDeDados; each validation returns a Boolean.
  ''' </summary>
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO) As Boolean
End Interface
