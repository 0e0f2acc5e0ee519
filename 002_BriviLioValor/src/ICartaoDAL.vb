''' <summary>
''' Declares data access for Cartao rows identified by three parts: CdCartao, CdPessoaUsuaria and
''' CdTipoCartao. _obter, _excluir, _existe and _obterNoCheckSum all require these three parts.
''' CartaoBO and the keys are passed ByRef, and the PAF checksum members form update and validate
''' pairs for a record and for the table.
''' </summary>
Public Interface ICartaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Codes default to 0, and CdCnpjCpf, CdIEstRg and NmPessoa are strings that default to empty.
    ''' An explicit 0 or empty value cannot be told apart from an omitted filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCartao As Integer = 0, Optional ByVal CdCnpjCpf As String = "", Optional ByVal CdIEstRg As String = "", Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCartao As Integer = 0, Optional ByVal NmPessoa As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaoBO As CartaoBO) As Boolean
End Interface
