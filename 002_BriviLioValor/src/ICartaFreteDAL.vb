''' <summary>
''' Declares data access for carta-frete rows addressed by CdPessoaUsuaria with
''' CdSequencialCartaFrete. It also declares _atualizarSituacaoCartaFrete and a pair that sets the
''' faturado state against a CdContaAReceber. The record members pass keys ByRef like the other DAL
''' contracts. The _existe overload with DsCartaFrete, _consultarCartaFrete and
''' _consultarCartaFreteAFaturar instead take BDados and every argument ByVal.
''' </summary>
Public Interface ICartaFreteDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' NoSituacaoCartaFrete and CdTipoCartaFrete default to -1, so 0 can be passed for them as a
    ''' real value. For the other codes and the dates, an explicit 0 or Nothing looks the same as an
    ''' omitted argument.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSequencialCartaFrete As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal DtFaturamentoInicial As Date = Nothing, Optional ByVal DtFaturamentoFinal As Date = Nothing, Optional ByVal DtInclusaoInicial As Date = Nothing, Optional ByVal DtInclusaoFinal As Date = Nothing, Optional ByVal DtVencimentoInicial As Date = Nothing, Optional ByVal DtVencimentoFinal As Date = Nothing, Optional ByVal NoSituacaoCartaFrete As Integer = -1, Optional ByVal CdTipoCartaFrete As Integer = -1, Optional ByVal NmCliente As String = "", Optional ByVal DsCartaFrete As String = "") As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSequencialCartaFrete As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CartaFreteBO As CartaFreteBO) As Boolean
    Sub _atualizarSituacaoCartaFrete(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialCartaFrete As Integer, ByVal NoSituacaoCartaFrete As Integer)
    ''' <summary>
    ''' This overload is told apart from the other _existe by the extra String DsCartaFrete. Being
    ''' all ByVal, it cannot write back into the caller's BDados or keys.
    ''' </summary>
    Function _existe(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialCartaFrete As Integer, ByVal DsCartaFrete As String) As Boolean
    ''' <summary>
    ''' Here CdTipoCartaFrete defaults to 0 rather than -1, and DsCartaFrete is an Integer rather
    ''' than a String. A search moved from _consultar must restate both.
    ''' </summary>
    Function _consultarCartaFrete(ByVal BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSequencialCartaFrete As Integer = 0, Optional ByVal CdTipoCartaFrete As Integer = 0, Optional ByVal DsCartaFrete As Integer = 0, Optional ByVal CdCliente As Integer = 0) As Data.Common.DbDataReader
    Function _consultarCartaFreteAFaturar(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal NoCartaFrete As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' The codes arrive as one DsListCdCartaFrete string, in a format the implementation parses.
    ''' _alterarCartaFreteParaNAOFaturado takes only CdContaAReceber, so it can select by that code
    ''' but not by a list.
    ''' </summary>
    Function _alterarCartaFreteParaFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer, ByVal DsListCdCartaFrete As String) As Boolean
    Function _alterarCartaFreteParaNAOFaturado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As Boolean
End Interface
