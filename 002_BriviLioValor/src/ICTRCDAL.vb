''' <summary>
''' Declares data access for CTRC records identified by four parts, CdFornecedor, CdPessoaUsuaria,
''' CdTipoCtrc and NoCtrc, in that order in _obter, _excluir, _existe and _obterNoCheckSum.
''' Alongside CRUD and PAF checksum members it offers a pre-insert check, _validarInclusao, whose
''' parameters follow a different order.
''' </summary>
Public Interface ICTRCDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The CTRC and NF emission ranges default to Nothing, which for Date is the minimum value.
    ''' Numeric filters default to 0, and names and the CT-e key default to the empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Int32 = Nothing, Optional ByVal CdFornecedorNF As Int32 = Nothing, Optional ByVal NmFornecedor As String = "", Optional ByVal NmFornecedorNF As String = "", Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoCtrc As Int32 = Nothing, Optional ByVal DsChaveCte As String = "", Optional ByVal DtEmissaoCtrcInicial As Date = Nothing, Optional ByVal DtEmissaoCtrcFinal As Date = Nothing, Optional ByVal DtEmissaoNFInicial As Date = Nothing, Optional ByVal DtEmissaoNFFinal As Date = Nothing, Optional ByVal NoCtrc As Integer = Nothing, Optional ByVal NoNf As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCtrc As Int32) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CTRCBO As CTRCBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CTRCBO As CTRCBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCtrc As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCtrc As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCtrc As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCBO As CTRCBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCBO As CTRCBO) As Boolean
    ''' <summary>
    ''' Puts the user code first and passes every key ByVal, unlike the ByRef key order above. It
    ''' returns Object, so callers must convert the result before using it.
    ''' </summary>
    Function _validarInclusao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdFornecedor As Integer, ByVal CdTipoCtrc As Integer, ByVal NoCtrc As Integer) As Object
End Interface
