''' <summary>
''' Declares persistence for records keyed by CdEntregador and CdPessoaUsuaria. A second set of
''' calls acts on a Pessoa row, which is addressed by a single code.
''' </summary>
Public Interface IEntregadorDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdEntregador As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmEntregador As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdEntregador As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    'Permite inclusão, alteração e exclusão da Pessoa Entregador
    Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO)
    Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef EntregadorBO As EntregadorBO)
    ''' <summary>
    ''' Deletes by CdEntregador alone. The CdPessoaUsuaria that _excluir requires is not taken here.
    ''' </summary>
    Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdEntregador As Integer)
    Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean
    ''' <summary>
    ''' Unlike its neighbours, it has no leading underscore and takes only the CdCgcCpf string, so
    ''' its arguments do not narrow it by CdPessoaUsuaria.
    ''' </summary>
    Function ObterEntregadorPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByRef CdCgcCpf As String) As Data.Common.DbDataReader
    Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Data.Common.DbDataReader
End Interface
