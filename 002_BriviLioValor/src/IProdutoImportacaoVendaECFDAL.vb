' This contract maps ECF sale product codes. Each row is found by a user-person code, a String
' product code and an import-type code. Besides the standard CRUD members, one query lists items
' that have no matching row in this mapping.
Imports System.Data.Common

Partial Public Interface IProdutoImportacaoVendaECFDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The string key part defaults to an empty string and the two integer parts default to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoVendaECF As String = "", Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As DbDataReader
    ''' <summary>
    ''' CdProdutoVendaECF is a String, so it is the only key part that can be Nothing as well as
    ''' empty.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoVendaECF As String, ByRef CdTipoImportacaoVendaECF As Integer) As Integer
#End Region

    ''' <summary>
    ''' Only the database handle is taken, with no filters, and the result is a reader that the
    ''' caller must close.
    ''' </summary>
    Function _consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECF(ByRef BDados As BancoDeDados) As DbDataReader
End Interface
