''' <summary>
''' LogSincronizacaoAdministradoraFidelidade
''' </summary>
Public Interface ILogSincronizacaoAdministradoraFidelidadeDAL

#Region " USUAL "

    ' Baseado na tabela: LogSincronizacaoAdministradoraFidelidade 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer)
    ''' <summary>
    ''' All keyed members take only IdSincronizacaoAdministradoraFidelidade, ByRef, so an
    ''' implementation may write to the caller's variable.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' The single filter defaults to 0, so 0 and an omitted argument arrive identically.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdSincronizacaoAdministradoraFidelidade As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Takes only BDados, so the identifier it returns can't depend on any key the caller supplies.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes the whole LogSincronizacaoAdministradoraFidelidadeBO, unlike _excluir and _obter,
    ''' which take just the key.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO)

#End Region

End Interface
