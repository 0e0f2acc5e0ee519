' Terminal product rows are found by user-person code and terminal product code. The standard CRUD
' members are joined by checksum maintenance and validation at both record and table level.
Imports System.Data.Common

Partial Public Interface IProdutoTerminalDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Only the two key fields are offered as filters, and each defaults to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoTerminal As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As Integer
    ''' <summary>
    ''' The record-level update and validation take the whole ProdutoTerminalBO ByRef, while the
    ''' table-level pair takes only BDados.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoTerminalBO As ProdutoTerminalBO) As Boolean
#End Region

End Interface
