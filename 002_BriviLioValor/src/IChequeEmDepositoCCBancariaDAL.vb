''' <summary>
''' Declares data access for cheque records tied to a bank-account deposit, each keyed by
''' CdDepositoCCBancaria, CdPessoaUsuaria and NoRecebimento in that order. The single-row members
''' take this three-part key ByRef, and _incluir and _alterar take a ChequeEmDepositoCCBancariaBO.
''' The PAF checksum group works at both record and table level.
''' </summary>
Public Interface IChequeEmDepositoCCBancariaDAL


  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' All three filters default to 0, so a query for NoRecebimento 0 looks the same to the
  ''' implementation as one that leaves the receipt filter out.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional CdDepositoCCBancaria As Integer = Nothing,
                      Optional CdPessoaUsuaria As Integer = Nothing,
                      Optional NoRecebimento As Integer = Nothing) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados,
                  ByRef CdDepositoCCBancaria As Integer,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef NoRecebimento As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO)

  ''' <summary>
  ''' The key parts are all Integers in the same order as _obter; passing them positionally in
  ''' another order still compiles.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados,
               ByRef CdDepositoCCBancaria As Integer,
               ByRef CdPessoaUsuaria As Integer,
               ByRef NoRecebimento As Integer)

  Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdDepositoCCBancaria As Integer,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef NoRecebimento As Integer) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdDepositoCCBancaria As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef NoRecebimento As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) As Boolean
End Interface
