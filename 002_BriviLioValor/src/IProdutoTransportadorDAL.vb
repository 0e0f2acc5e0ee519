' This is the CRUD contract for carrier product rows, each found by one integer code with no
' user-person code.
Imports System.Data.Common

Partial Public Interface IProdutoTransportadorDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The EAN-13, NCM and name filters default to empty strings, and the integer filters default
    ''' to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProdutoTransportador As Integer = 0, Optional ByVal DsEan13 As String = "", Optional ByVal DsNCM As String = "", Optional ByVal NmProdutoTransportador As String = "", Optional ByVal NoTipo As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoTransportadorBO As ProdutoTransportadorBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoTransportadorBO As ProdutoTransportadorBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As Boolean
    ''' <summary>
    ''' The key is a single ByRef Integer, unlike most sibling interfaces, which put the user-person
    ''' code first.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoTransportador As Integer) As Integer
#End Region

End Interface
