''' <summary>
''' Declares data access for loyalty clients keyed by CdClienteFidelidade alone; no member here
''' takes CdPessoaUsuaria. Pessoa-table members take the same code, and _incluirPessoa and
''' _alterarPessoa take the same ClienteFidelidadeBO as _incluir and _alterar.
''' _obterClienteFidelidade takes an RFID identifier string and returns an Integer.
''' </summary>
Public Interface IClienteFidelidadeDAL


 Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

 Function _consultar(ByRef BDados As BancoDeDados,
                     Optional CdClienteFidelidade As Integer = Nothing,
                     Optional CdGrupoCliente As Integer = Nothing,
                     Optional NmClienteFidelidade As String = "",
                     Optional CdCgcCpf As String = "",
                     Optional CdTelefone As String = "") As Common.DbDataReader

 ''' <summary>
 ''' Both keys are Optional, so _obter can be called with the code, the CgcCpf, both or neither. A
 ''' caller passing only CdCgcCpf needs a named argument or an empty position for
 ''' CdClienteFidelidade.
 ''' </summary>
 Function _obter(ByRef BDados As BancoDeDados,
                 Optional CdClienteFidelidade As Integer = Nothing,
                 Optional CdCgcCpf As String = "") As Common.DbDataReader

 Sub _incluir(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO)

 Sub _alterar(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO)

 Sub _excluir(ByRef BDados As BancoDeDados,
              ByRef CdClienteFidelidade As Integer)

 Function _existe(ByRef BDados As BancoDeDados,
                  ByRef CdClienteFidelidade As Integer) As Boolean

 Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                           ByRef CdClienteFidelidade As Integer) As Integer

 Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO)
 Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef ClienteFidelidadeBO As ClienteFidelidadeBO)
 Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdClienteFidelidade As Integer)
 Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdClienteFidelidade As Integer) As Boolean

 ''' <summary>
 ''' Takes CdCgcCpf ByRef, so the implementation may assign a new string to the caller's variable.
 ''' </summary>
 Function _obterClienteFidelidadePeloCgcCpf(ByRef BDados As BancoDeDados,
                               ByRef CdCgcCpf As String) As Common.DbDataReader

 ''' <summary>
 ''' Unlike the other lookups here it takes its argument ByVal and returns an Integer rather than a
 ''' reader.
 ''' </summary>
 Function _obterClienteFidelidade(ByRef BDados As BancoDeDados, ByVal DsIdentificadorRfidCliente As String) As Integer

End Interface
