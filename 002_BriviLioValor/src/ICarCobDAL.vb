''' <summary>
''' Declares data access for CarCob rows addressed by CdCarCob with CdPessoaUsuaria, the pair shared
''' by _obter, _excluir, _existe and _obterNoCheckSum. _consultar takes both as optional filters
''' that default to 0. Keys and CarCobBO are all passed ByRef, so an implementation may write back
''' into the caller's variables. The PAF checksum members come as update and validate pairs, one for
''' a record and one for the table.
''' </summary>
Public Interface ICarCobDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCarCob As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCarCob As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCarCob As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCarCob As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCarCob As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CarCobBO As CarCobBO) As Boolean
End Interface
