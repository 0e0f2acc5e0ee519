''' <summary>
''' Declares data access for SincronizacaoAdministradoraFidelidade records keyed by the single
''' Integer IdSincronizacaoAdministradoraFidelidade, with no CdPessoaUsuaria. It has only the
''' standard query, read, write, existence and checksum members.
''' </summary>
Public Interface ISincronizacaoAdministradoraFidelidadeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The single filter defaults to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal IdSincronizacaoAdministradoraFidelidade As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Reads one record by its Integer key, passed ByRef.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Boolean
    ''' <summary>
    ''' Returns the stored Integer checksum for that key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As Integer

End Interface
