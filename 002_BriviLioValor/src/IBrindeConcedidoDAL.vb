''' <summary>
''' Declares data access for BrindeConcedido records keyed by CdBrindeConcedido and CdPessoaUsuaria.
''' It offers CRUD, a lookup by note, and PAF checksum members split between one record, given a
''' BrindeConcedidoBO, and the whole table, given only BDados.
''' </summary>
Public Interface IBrindeConcedidoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter defaults to Nothing, so an omitted filter and an explicit 0 arrive as the same
    ''' value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrindeConcedido As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdPromocao As Integer = Nothing, Optional ByVal CdTipoNF As Integer = Nothing, Optional ByVal NoNota As Int32 = Nothing) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
    ''' <summary>
    ''' Unlike _consultar, all three filters here are required and passed ByVal, selecting by note
    ''' type and note number for one user.
    ''' </summary>
    Function _consultarBrindeConcedido(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoNF As Int32, ByVal NoNota As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBrindeConcedido As Integer, ByRef CdPessoaUsuaria As Integer) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BrindeConcedidoBO As BrindeConcedidoBO) As Boolean
End Interface
