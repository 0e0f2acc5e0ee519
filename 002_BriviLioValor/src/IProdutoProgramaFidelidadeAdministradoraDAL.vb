' This contract links a product to a loyalty-programme administrator. Each link is found by
' user-person, product and programme codes. Only the standard CRUD set is declared, with no
' checksum update or validation members.
Imports System.Data.Common

Partial Public Interface IProdutoProgramaFidelidadeAdministradoraDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The three filters are the three key fields, and each defaults to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Boolean
    ''' <summary>
    ''' The checksum number comes back as an Integer for one row found by the full three-part key.
    ''' No matching update or validate member is declared here.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As Integer
#End Region

End Interface
