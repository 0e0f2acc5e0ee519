Imports System.Data.Common
''' <summary>
''' Contract for ControleDeSincronizacao records keyed by the String NmTabela instead of a numeric
''' code, with checksum members and one extra Integer query.
''' </summary>
Public Interface IControleDeSincronizacaoDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The last-update filters are Integers that default to 0: an initial/final pair plus separate
    ''' sent and received values. NmTabela defaults to an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmTabela As String = "", Optional ByVal NoUltimaAtualizacaoInicial As Integer = 0, Optional ByVal NoUltimaAtualizacaoFinal As Integer = 0, Optional ByVal NoUltimaAtualizacaoEnviada As Integer = 0, Optional ByVal NoUltimaAtualizacaoRecebida As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmTabela As String)

    Function _existe(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmTabela As String) As Integer

    ''' <summary>
    ''' Takes NoUltimaAtualizacao ByVal and returns an Integer. Unlike the lookup members, it has no
    ''' NmTabela argument.
    ''' </summary>
    Function _verificaQtTabelasAtualizadasNoControleDeSincronizacao(ByRef BDados As BancoDeDados, ByVal NoUltimaAtualizacao As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) As Boolean

End Interface
