Imports System.Data.Common

''' <summary>
''' The abastecimento, cupom fiscal and nota de saída accumulation contracts all key their rows by
''' CdAcumuloFidelidadeAdministradora plus CdPessoaUsuaria, the same pair this contract uses.
''' </summary>
Public Interface IAcumuloFidelidadeAdministradoraDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdTipoNF is Integer here but Byte in the nota de saída contract, so values above 255
    ''' accepted here do not fit there. Text filters default to an empty string, numeric ones to 0,
    ''' and both dates to Nothing, which for Date is DateTime.MinValue.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal CdTipoNF As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoAndamento As Integer = 0, Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
    'Função para obter a quantidade de pontos acumulado pelo cliente de acordo com o CPF, somando os pontos acumulados no mês ou somando os pontos acumulados até o dia da data informada
    Function _obterAcumuloPorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, ByVal DsCPFCliente As String, ByVal DtConsulta As Date, ByVal IcIncluirDia As Boolean) As Integer
    'Função para obter a quantidade de pontos recebidos destinados à programas de fidelidade do mês ou até o dia da data informada, do cliente de acordo com o CPF
    Function _obterRecebimentoBeBluePorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, ByVal DsCPFCliente As String, ByVal DtConsulta As Date, ByVal IcIncluirDia As Boolean) As Integer

End Interface
