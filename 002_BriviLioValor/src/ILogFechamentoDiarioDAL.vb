' Declares data access for LogFechamentoDiario rows, keyed by CdPessoaUsuaria and DtEdicao:
' existence check, keyed read and checksum number, insert and update from a LogFechamentoDiarioBO,
' delete, filtered query and identifier lookup.
Imports System.Runtime.InteropServices

''' <summary>
''' LogFechamentoDiario
''' </summary>
Public Interface ILogFechamentoDiarioDAL

#Region " USUAL "

    ' Baseado na tabela: LogFechamentoDiario 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As Date)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As Date) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As Date) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEdicao As Date) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Omitted filters default to 0 and Nothing, and Nothing as a Date is #1/1/0001#, so that value
    ''' can't serve as a real filter date.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEdicao As Date = Nothing) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO)

#End Region

End Interface
