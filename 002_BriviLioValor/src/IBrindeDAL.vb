''' <summary>
''' Gift contract keyed by CdBrinde plus CdPessoaUsuaria, with record and table checksum members.
''' </summary>
Public Interface IBrindeDAL
    ''' <summary>
    ''' Takes only the database handle, so the Integer it returns does not depend on any particular
    ''' gift record.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcDisponivelParaResgateDePontosFidelidade defaults to -1, keeping 0 and 1 as distinct
    ''' values. Omitted codes arrive as 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrinde As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NmBrinde As String = "", Optional ByVal IcDisponivelParaResgateDePontosFidelidade As Integer = -1) As Common.DbDataReader
    ''' <summary>
    ''' Looks up one gift by the full two-part key; the caller receives an open DbDataReader and
    ''' must close it to release its connection.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO)
    ''' <summary>
    ''' Deletion uses the same CdBrinde and CdPessoaUsuaria pair as _obter and _existe rather than a
    ''' BrindeBO.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    ''' <summary>
    ''' Returns one Int32 checksum for the record located by the two-part key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO)
    ''' <summary>
    ''' The table-level checksum members take only the handle, unlike the record-level ones, which
    ''' take a whole BrindeBO.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeBO As BrindeBO) As Boolean
End Interface
