Imports System.Data.Common
''' <summary>
''' Contract for CreditoCofins records identified by a five-part Integer key: CdPessoaUsuaria plus a
''' year and a month for both apuração and crédito. The same five arguments, in the same order,
''' appear in _obter, _excluir, _existe and _obterNoCheckSum.
''' </summary>
Public Interface ICreditoCofinsDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAnoApuracao As Integer = 0, Optional ByVal NoAnoCredito As Integer = 0, Optional ByVal NoMesApuracao As Integer = 0, Optional ByVal NoMesCredito As Integer = 0) As DbDataReader

    ''' <summary>
    ''' The order is user, apuração year, crédito year, apuração month, crédito month, so the two
    ''' years come before the two months instead of each period's year sitting next to its month.
    ''' For apuração month 7 of year A and crédito month 6 of year B, a positional call passes
    ''' (user, A, B, 7, 6).
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoCofinsBO As CreditoCofinsBO) As Boolean

End Interface
