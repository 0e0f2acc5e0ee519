''' <summary>
''' Declares data access for CEST records keyed by the CdCEST string, with CRUD, existence,
''' NoCheckSum and PAF checksum members, none of which takes a user code.
''' </summary>
Public Interface ICESTDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters default to the empty string, so a call with no filters passes two empty
    ''' strings.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal DsCEST As String = "") As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO) As Boolean
End Interface
