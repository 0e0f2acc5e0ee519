' Declares data access for vale records keyed by CdPessoaUsuaria and CdVale, with the standard
' read and write members, PAF checksum members and billing members. _consultarValeAFaturar takes a
' client and optional caixa and vale codes. _alterarValeParaFaturado takes a receivable code plus
' a list of vale codes. _alterarValeParaNaoFaturado takes only the receivable code.
Imports System.Data.Common

Public Interface IValeDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaUsuaria As Integer = 0,
                        Optional CdVale As Integer = 0,
                        Optional CdCaixa As Integer = 0,
                        Optional NmCliente As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Integer

#End Region

#Region "Particulares"

    ''' <summary>
    ''' With no As clause the return type is Object, so callers must convert the result themselves.
    ''' </summary>
    Function _validarAlteracaoExclusaoDaContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer)

#End Region


#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO) As Boolean

#End Region


    ''' <summary>
    ''' CdPessoaUsuaria and CdCliente are required, while CdCaixa and CdVale default to 0 when
    ''' omitted.
    ''' </summary>
    Function _consultarValeAFaturar(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdCliente As Integer, Optional CdCaixa As Integer = 0, Optional CdVale As Integer = 0) As DbDataReader


    ''' <summary>
    ''' All vale codes travel in one String, so the caller must build it in whatever layout the
    ''' implementer parses.
    ''' </summary>
    Function _alterarValeParaFaturado(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer, ByRef DsListCdVale As String) As DbDataReader


    Function _alterarValeParaNaoFaturado(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer) As DbDataReader


End Interface
