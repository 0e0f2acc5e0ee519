Imports System.Data.Common
''' <summary>
''' Contract for CupomFiscal records identified by CdPessoaUsuaria, DtEmissao, NoCupomFiscal and
''' NoImpressora, plus identifier queries and readers for related records. Nine members take only
''' BDados and return an Integer, one for each related kind, including venda, caixa venda, cartão,
''' redução Z and remessa. Most readers listed after the checksum members take the same four-part
''' key ByRef and return a DbDataReader, which the caller must close or dispose. The redução Z
''' readers use DtMovimento and drop NoCupomFiscal, and the sangria reader uses CdSangria instead.
''' </summary>
Public Interface ICupomFiscalDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaVenda(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaCaixaVenda(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaCartao(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaReceverAEnviar(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaReducaoZ(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaReducaoZAliq(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaReducaoZPgto(ByRef BDados As BancoDeDados) As Integer

    Function _consultarIdentificadorDaRemessa(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' NoImpressora is a Byte, so printer numbers are limited to 0 through 255. The two emission
    ''' dates default to Nothing, which is DateTime.MinValue, and NmCliente defaults to an empty
    ''' string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal NmCliente As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer

    ''' <summary>
    ''' Unlike the other cupom-level members, this takes neither CdPessoaUsuaria nor any part of the
    ''' cupom key, only a note number passed ByVal.
    ''' </summary>
    Sub _desvincularCupomFiscal(ByRef BDados As BancoDeDados, ByVal NoNota As Integer)

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO) As Boolean

    ''' <summary>
    ''' CdTipoKardex is an extra ByRef argument beyond the cupom key. _consultarVendaCancelada,
    ''' _consultarRemesa and _consultarCaixaVenda take it too.
    ''' </summary>
    Function _consultarVenda(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As DbDataReader

    Function _consultarVendaCancelada(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As DbDataReader

    ''' <summary>
    ''' Besides the cupom key and CdTipoKardex, the table name and its key-field name arrive as
    ''' plain Strings, so the caller chooses both on every call.
    ''' </summary>
    Function _consultarRemesa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer, ByVal Nmtabela As String, ByVal NmCampoChave As String) As DbDataReader

    Function _consultarCaixaVenda(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As DbDataReader

    ''' <summary>
    ''' Keyed only by the user and CdSangria, with no emission date, cupom number or printer.
    ''' </summary>
    Function _consultarCaixaSangria(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As DbDataReader

    Function _consultarCaixaSuprimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader

    Function _consultarCaixaVendaACredito(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader

    Function _consultarCartao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader

    Function _consultarAReceberEnvia(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As DbDataReader

    ''' <summary>
    ''' The three redução Z readers share the user, DtMovimento and NoImpressora, all passed ByRef,
    ''' and none takes NoCupomFiscal.
    ''' </summary>
    Function _consultarReducaoZ(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As DbDataReader

    Function _consultarReducaozAliq(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As DbDataReader

    Function _consultarReducaoZPgtos(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As DbDataReader

    ''' <summary>
    ''' Every argument is ByVal here: the user, a DtMovimentoInicial/DtMovimentoFinal range and
    ''' NoTipoCooperado as an Integer.
    ''' </summary>
    Function _consultarResumoDeVendasCooperadosEMensalista(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimentoInicial As Date, ByVal DtMovimentoFinal As Date, ByVal NoTipoCooperado As Integer) As DbDataReader

End Interface
