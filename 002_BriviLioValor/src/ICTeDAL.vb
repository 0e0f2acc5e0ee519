''' <summary>
''' Declares data access for CTe records keyed by four parts: CdPessoaEmitente, CdPessoaUsuaria,
''' CdTipoCTe and NoCTe. Besides CRUD, it covers a query for CTe to be invoiced and updates of
''' progress carrying rejection reason, key, protocol and status. It also switches CTe between
''' invoiced and not invoiced through a receivable code.
''' </summary>
Public Interface ICTeDAL
    ''' <summary>
    ''' This identifier lookup is scoped by user code and CTe type and returns Int32, unlike the
    ''' parameterless versions in the other interfaces.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoCTe As Int32) As Int32
    ''' <summary>
    ''' NoStatusCTe defaults to -1, while the other numeric filters default to 0 through Nothing.
    ''' The HrEmissao bounds default to DateTime.MinValue, and the text filters to the empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidadeFim As Int32 = Nothing, Optional ByVal CdCidadeInicio As Int32 = Nothing, Optional ByVal CdPessoaDestinatario As Int32 = Nothing, Optional ByVal CdPessoaEmitente As Int32 = Nothing, Optional ByVal CdPessoaExpedidor As Int32 = Nothing, Optional ByVal CdPessoaRecebedor As Int32 = Nothing, Optional ByVal CdPessoaRemetente As Int32 = Nothing, Optional ByVal CdPessoaSeguradora As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoCTe As Int32 = Nothing, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsMotivoRejeicao As String = "", Optional ByVal HrEmissaoInicial As DateTime = Nothing, Optional ByVal HrEmissaoFinal As DateTime = Nothing, Optional ByVal NoCTe As Int32 = Nothing, Optional ByVal NoModal As Int32 = Nothing, Optional ByVal NoModelo As Int32 = Nothing, Optional ByVal NoSerie As Int32 = Nothing, Optional ByVal NoStatusCTe As Int32 = -1, Optional ByVal NoTipoCTe As Int32 = Nothing, Optional ByVal NoTipoEmissao As Int32 = Nothing, Optional ByVal NmPessoaDestinatario As String = "") As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32) As Common.DbDataReader
    ''' <summary>
    ''' Every filter here is required and ByVal, and the emission bounds are plain Date values
    ''' rather than the optional DateTime pair used by _consultar.
    ''' </summary>
    Function _consultarCTeAFaturar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdPessoaEmitente As Int32, ByVal CdTipoCTe As Int32, ByVal DtEmisssaoInicial As Date, ByVal DtEmisssaoFinal As Date, ByVal CdCliente As Int32, ByVal NoCTe As Int32) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CTeBO As CTeBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CTeBO As CTeBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32) As Int32
    ''' <summary>
    ''' DsMotivoRejeicao is required, while the key, protocol and status are optional. An omitted
    ''' NoStatusCTe arrives as the StatusNFE value whose underlying number is 0.
    ''' </summary>
    Sub _atualizarAndamentoCTe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdTipoCTe As Int32, ByVal CdPessoaEmitente As Int32, ByVal NoCTe As Int32, ByVal DsMotivoRejeicao As String, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsProtocoloCTe As String = "", Optional ByVal NoStatusCTe As Comum.Enumerador.StatusNFE = Nothing)
    ''' <summary>
    ''' Links one CTe, named by all four key parts, to CdContaAReceber.
    ''' </summary>
    Sub _alterarCTeParaFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdPessoaEmitente As Int32, ByVal CdTipoCTe As Int32, ByVal NoCTe As Int32, ByVal CdContaAReceber As Int32)
    ''' <summary>
    ''' Names no CTe, only the user and the receivable code, so CdContaAReceber is the only selector
    ''' for the revert besides the user.
    ''' </summary>
    Sub _alterarCTeParaNaoFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdContaAReceber As Int32)
End Interface
