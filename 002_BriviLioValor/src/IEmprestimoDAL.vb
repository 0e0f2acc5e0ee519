''' <summary>
''' Declares CRUD and checksum operations for records keyed by CdEmprestimo and CdPessoaUsuaria, all
''' run against the caller's BancoDeDados. Per-record checksum calls take the whole EmprestimoBO,
''' while the table-level refresh and validation take only the handle.
''' </summary>
Public Interface IEmprestimoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Fourteen optional filters: nine numeric codes default to 0, NmPessoa to empty, and two date
    ''' ranges to #12:00:00 AM#, equal to Date.MinValue. Because defaults coincide with real zero
    ''' values, an explicit 0 or Date.MinValue is the same as leaving the filter out. Codes such as
    ''' CdContaAReceber, NoContasAPagar and NoLanCcBancaria can be filtered but are not part of the
    ''' key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaAReceber As Int32 = 0, Optional ByVal CdEmprestimo As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtEmprestimoInicial As Date = #12:00:00 AM#, Optional ByVal DtEmprestimoFinal As Date = #12:00:00 AM#, Optional ByVal DtVencimentoInicial As Date = #12:00:00 AM#, Optional ByVal DtVencimentoFinal As Date = #12:00:00 AM#, Optional ByVal NoContasAPagar As Int32 = 0, Optional ByVal NoDestinoRecurso As Int32 = 0, Optional ByVal NoLancamentoCaixaGeral As Int32 = 0, Optional ByVal NoLanCcBancaria As Int32 = 0, Optional ByVal NoOperacao As Int32 = 0, Optional ByVal NoOrigemRecurso As Int32 = 0, Optional ByVal NmPessoa As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEmprestimo As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmprestimoBO As EmprestimoBO) As Boolean

End Interface
