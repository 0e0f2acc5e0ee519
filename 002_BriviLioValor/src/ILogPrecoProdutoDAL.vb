' Declares data access for LogPrecoProduto rows, keyed by CdPessoaUsuaria, CdProduto and DtEdicao:
' existence check, keyed read and checksum number, insert and update from a LogPrecoProdutoBO,
' delete, filtered query and identifier lookup.
Imports System.Runtime.InteropServices

''' <summary>
''' LogPrecoProduto
''' </summary>
Public Interface ILogPrecoProdutoDAL

#Region " USUAL "

    ' Baseado na tabela: LogPrecoProduto 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogPrecoProdutoBO As LogPrecoProdutoBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtEdicao As Date) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' CdUsuarioEdicao sits between CdProduto and DtEdicao here although it isn't part of the key,
    ''' so positional arguments copied from the keyed calls land on the wrong filter; named
    ''' arguments avoid that.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdUsuarioEdicao As Integer = 0, Optional ByVal DtEdicao As Date = Nothing) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogPrecoProdutoBO As LogPrecoProdutoBO)
#End Region

End Interface
