''' <summary>
''' Declares data access for CFOP records keyed by an Integer CdCfop, with CRUD, existence,
''' NoCheckSum and PAF checksum members and no user scope.
''' </summary>
Public Interface ICFOPDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Filters by a CdCfopInicial–CdCfopFinal pair. Both bounds default to 0 through Nothing, so an
    ''' omitted bound equals an explicit 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfopInicial As Integer = Nothing, Optional ByVal CdCfopFinal As Integer = Nothing) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO) As Boolean
End Interface
