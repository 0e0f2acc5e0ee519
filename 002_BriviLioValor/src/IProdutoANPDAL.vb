' ANP product rows are found by a single integer code, with no user-person code. Besides the usual
' CRUD members, there are two checksum writers, one for a single record and one for the whole
' table, and two matching checks that return Boolean.
Imports System.Data.Common

Partial Public Interface IProdutoANPDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The code filter defaults to 0 and the name filter to an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal NmProdutoANP As String = "") As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As Integer
    ''' <summary>
    ''' The record-level members receive the whole ProdutoANPBO rather than just its key, so the
    ''' implementation has the full record; the table-level pair needs only the database handle.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO) As Boolean
#End Region


End Interface
