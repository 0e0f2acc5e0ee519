' Callers read and write production-product rows through a BancoDeDados handle they pass in. Reads
' come back as a DbDataReader that the caller must read and close. Writes take a
' ProducaoProdutoBO. Every single-row member finds its row by the pair of user-person code and
' production-product code.
Imports System.Data.Common

Public Interface IProducaoProdutoDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter defaults to 0, so a caller passes only the criteria it needs. Unlike the key
    ''' arguments elsewhere, these are ByVal.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProducaoProduto As Integer = 0, Optional ByVal IcSincronizado As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProducaoProdutoBO As ProducaoProdutoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProducaoProdutoBO As ProducaoProdutoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As Integer
#End Region

End Interface
