' Products are read and written through a contract that has the CRUD and checksum members seen in
' the sibling interfaces. It adds queries for pricing, stock management, sale permission and
' average sales over a period. Rows are found by user-person code plus product code. Several
' queries return a DbDataReader that the caller must close. The two price lookups return a Decimal
' directly, and _obterProduto returns a plain Object.
Imports System.Data.Common

Partial Public Interface IProdutoDAL
    
#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Most Integer filters default to 0, but FlVendBomba and IcAtivo default to -1 instead.
    ''' IcProdutoParaRevenda is a Boolean defaulting to False, and the text filters default to empty
    ''' strings.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdCodBarras As String = "", Optional ByVal NmProduto As String = "", Optional ByVal NoTipo As Integer = 0, Optional ByVal FlVendBomba As Integer = -1, Optional ByVal IcAtivo As Integer = -1, Optional ByVal DsGTIN As String = "", Optional ByVal IcProdutoParaRevenda As Boolean = False, Optional ByVal NmCampoParaOrdernar As String = "") As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoBO As ProdutoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoBO As ProdutoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer
#End Region

    ''' <summary>
    ''' The result is typed Object, so callers must cast it. The bar-code argument here is an
    ''' Integer, unlike the String bar code taken by _consultar. IcConsultaUltimoCusto defaults to
    ''' True and the other flag to False.
    ''' </summary>
    Function _obterProduto(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdCodBarras As Integer = 0, Optional ByVal IcRestaurarDefaulSeNaoEcontrarRegistro As Boolean = False, Optional ByVal IcConsultaUltimoCusto As Boolean = True) As Object

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoBO As ProdutoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoBO As ProdutoBO) As Boolean

    ''' <summary>
    ''' Unlike _consultar, every argument here is required and passed ByVal, so the implementation
    ''' cannot change the caller's variables.
    ''' </summary>
    Function _consultarProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdGrupoProduto As Integer, ByVal IcAtivo As Integer) As DbDataReader

    ''' <summary>
    ''' This is a Sub with no return value, so any result stays in the database reached through
    ''' BDados. Both bounds are Date values and carry a time of day as well as the day.
    ''' </summary>
    Sub _calcularVendaMediaDeProdutosNoPeriodo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date)

    ''' <summary>
    ''' The declaration runs onto a second line through implicit continuation after the comma. The
    ''' price data comes back as a reader rather than a number, so the caller reads the row to get
    ''' it.
    ''' </summary>
    Function _precoNegociadoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdTipoVenda As Integer, ByVal CdGrupoCliente As Integer, ByVal CdCliente As Integer, ByVal CdAbastecimento As Integer,
                                     ByVal IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean) As DbDataReader

    ''' <summary>
    ''' QtDiasSugestaoDeCompra is an integer count of days, and IcAtivo is an Integer here rather
    ''' than a Boolean.
    ''' </summary>
    Function _consultarGestaoEstoque(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdGrupoProduto As Integer, ByVal CdFornecedor As Integer, ByVal DtInicial As Date,
                                     ByVal DtFinal As Date, ByVal QtDiasSugestaoDeCompra As Integer, ByVal IcAtivo As Integer) As DbDataReader

    ''' <summary>
    ''' IdEmpenho and CdVeiculo are strings, while the client and cost-centre codes are integers.
    ''' The answer is a DbDataReader rather than a Boolean, so the caller reads the returned row to
    ''' decide.
    ''' </summary>
    Function _vereficarSeEPermitidoVendaDoItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String, ByVal CdVeiculo As String, ByVal CdCentroDeCustoCliente As Integer) As DbDataReader

    ''' <summary>
    ''' The price comes back as a Decimal for a product code, with no reader to close.
    ''' </summary>
    Function _obterPrecoDoProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Decimal

    ''' <summary>
    ''' This works like _obterPrecoDoProduto, but the price is found from a CdBico code instead of a
    ''' product code.
    ''' </summary>
    Function _obterPrecoDoProdutoDoBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As Decimal
End Interface
