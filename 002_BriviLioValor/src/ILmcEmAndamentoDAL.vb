''' <summary>
''' LMC Em Andamento
''' </summary>
Public Interface ILmcEmAndamentoDAL

#Region " USUAL "

    ' Baseado na tabela: LmcEmAndamento 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date)
    ''' <summary>
    ''' _existe, _excluir, _obter and _obterNoCheckSum all take the same key, CdPessoaUsuaria,
    ''' CdProduto and DtLmc, in that order, and take it ByRef, so an implementation may overwrite
    ''' the caller's variables.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LmcEmAndamentoBO As LmcEmAndamentoBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Each filter left out falls to its default of 0 or Nothing, and Nothing as a Date is
    ''' #1/1/0001#, so passing 0 or that date looks the same as omitting the filter.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtLmc As Date = Nothing) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LmcEmAndamentoBO As LmcEmAndamentoBO)
#End Region

End Interface
