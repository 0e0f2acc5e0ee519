''' <summary>
''' Declares the data-access contract for records keyed by CdPessoaUsuaria and NoDespesa. Besides
''' CRUD, it has a second identifier source, a String-returning deletion check, and per-record and
''' per-table checksum maintenance, all run against the caller's BancoDeDados.
''' </summary>
Public Interface IDespesaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Separate from _consultarIdentificador. Both return a plain Integer, and neither can write
    ''' into a DespesaBO because none is passed.
    ''' </summary>
    Function _consultarIdentificadorSeqDespesa(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Inclusion and posting dates each come as an initial/final pair defaulting to #12:00:00 AM#,
    ''' which equals Date.MinValue in VB. NmFornecedor is a text filter beside the numeric
    ''' CdFornecedor.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtInclusaoInicial As Date = #12:00:00 AM#, Optional ByVal DtInclusaoFinal As Date = #12:00:00 AM#, Optional ByVal DtLancamentoInicial As Date = #12:00:00 AM#, Optional ByVal DtLancamentoFinal As Date = #12:00:00 AM#, Optional ByVal NmFornecedor As String = "", Optional ByVal NoDespesa As Int32 = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal CdSeqDespesa As Int32 = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoDespesa As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As Integer

    ''' <summary>
    ''' The same signature appears in IDescargaDAL, so a caller holding either contract can ask this
    ''' with CdPessoaUsuaria and NoDespesa.
    ''' </summary>
    Function _validarExclusaoDaDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoDespesa As Int32) As String

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DespesaBO As DespesaBO) As Boolean

End Interface
