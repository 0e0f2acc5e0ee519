''' <summary>
''' Declares persistence for records keyed by CdPessoaUsuaria, CdTipoNF and NoNota, with identifier,
''' query, fetch, write, delete, existence and checksum-number calls, all run against the caller's
''' BancoDeDados. No checksum refresh or validation calls are declared.
''' </summary>
Public Interface IDescontoFidelidadeAdministradoraNotaSaidaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdTipoNF is a Byte here, so values above 255 cannot be passed. The
    ''' CdDescontoFidelidadeAdministradora filter is not taken by the key methods.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDescontoFidelidadeAdministradora As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoNF As Byte, ByRef NoNota As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer
End Interface
