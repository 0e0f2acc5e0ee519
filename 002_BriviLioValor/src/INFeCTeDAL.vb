''' <summary>
''' Declares the data-access contract for records that link an NF-e to a CT-e. The key has five
''' parts: issuer, user, CT-e type, NF-e key string and CT-e number. It has a query, a keyed read,
''' insert, update, delete, an existence test and a checksum-number lookup, but no checksum upkeep
''' methods.
''' </summary>
Public Interface INFeCTeDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter defaults to 0 or the empty string, so a zero code or a zero value cannot be
    ''' searched for. VlNFe can be filtered on but is not part of the key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaEmitente As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdTipoCTe As Integer = 0, _
                        Optional DsChaveNFe As String = "", _
                        Optional NoCTe As Integer = 0, _
                        Optional VlNFe As Decimal = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' The string key part DsChaveNFe sits between the Integer parts, and every keyed method
    ''' repeats this order.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NFeCTeBO As NFeCTeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NFeCTeBO As NFeCTeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As Integer
End Interface
