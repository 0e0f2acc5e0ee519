Imports System.Data.Common
''' <summary>
''' Contract for CreditoPIS records; its members and five-part key match the CreditoCofins contract
''' field for field, with CreditoPISBO in place of CreditoCofinsBO.
''' </summary>
Public Interface ICreditoPISDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' Every filter defaults to 0. As in _obter, the two years come before the two months, so a
    ''' positional call for apuração month 3 of year A and crédito month 1 of year B reads (user, A,
    ''' B, 3, 1).
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAnoApuracao As Integer = 0, Optional ByVal NoAnoCredito As Integer = 0, Optional ByVal NoMesApuracao As Integer = 0, Optional ByVal NoMesCredito As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO)

    ''' <summary>
    ''' All five key parts are ByRef, so an implementation may overwrite any of the caller's
    ''' variables.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoAnoApuracao As Integer, ByRef NoAnoCredito As Integer, ByRef NoMesApuracao As Integer, ByRef NoMesCredito As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CreditoPISBO As CreditoPISBO) As Boolean

End Interface
