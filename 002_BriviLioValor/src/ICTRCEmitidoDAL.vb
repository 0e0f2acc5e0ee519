''' <summary>
''' Declares data access for CTRCEmitido records keyed by CdPessoaUsuaria, CdTipoCtrc and
''' NoCTRCEmitido, with the user code first in each key list. It pairs CRUD with PAF checksum
''' members that refresh or validate either one record, given a CTRCEmitidoBO, or the whole table,
''' given only BDados.
''' </summary>
Public Interface ICTRCEmitidoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Mixes Int32 and Integer, which are the same type in Visual Basic. The emission and NF date
    ''' pairs default to DateTime.MinValue through Nothing, and numeric filters default to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoCtrc As Int32 = Nothing, Optional ByVal NoCTRCEmitido As Int32 = Nothing, Optional ByVal CdCliente As Int32 = Nothing, Optional ByVal CdClienteNF As Integer = Nothing, Optional ByVal DtEmissaoCTRCEmitidoInicial As DateTime = Nothing, Optional ByVal DtEmissaoCTRCEmitidoFinal As DateTime = Nothing, Optional ByVal DtEmissaoNFInicial As DateTime = Nothing, Optional ByVal DtEmissaoNFFinal As DateTime = Nothing) As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As Int32
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO) As Boolean
End Interface
