''' <summary>
''' Declares data access for Bomba records keyed by CdBomba and CdPessoaUsuaria, with CRUD,
''' existence, NoCheckSum and PAF checksum members. The record-level checksum pair takes a BombaBO,
''' while the table-level pair takes only BDados.
''' </summary>
Public Interface IBombaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Numeric filters default to 0 through Nothing and text filters to the empty string. As a
    ''' result, a filter on bomba or model code 0 arrives the same as no filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBomba As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdModeloBomba As Integer = Nothing, Optional ByVal NmModeloBomba As String = "", Optional ByVal NmProduto As String = "") As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBomba As Int32, ByRef CdPessoaUsuaria As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BombaBO As BombaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BombaBO As BombaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBomba As Int32, ByRef CdPessoaUsuaria As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBomba As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBomba As Int32, ByRef CdPessoaUsuaria As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BombaBO As BombaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BombaBO As BombaBO) As Boolean
End Interface
