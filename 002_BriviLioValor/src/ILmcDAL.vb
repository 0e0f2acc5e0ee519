''' <summary>
''' LMC
''' </summary>
Public Interface ILmcDAL

#Region " USUAL "

    ' Baseado na tabela: Lmc 
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO) 'CLASSE localTableG
    ''' <summary>
    ''' Table-wide checksum. It takes no key, so one call spans every Lmc row, unlike the per-record
    ''' method above.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' CdPessoaUsuaria, CdProduto and DtLmc together name one Lmc row, and the same three arguments
    ''' key _existe, _obter and _obterNoCheckSum. They are ByRef, so an implementation can overwrite
    ''' the caller's variables.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO)
    ''' <summary>
    ''' The returned DbDataReader is open and belongs to the caller, who must close or dispose it.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' An omitted filter arrives as 0, "" or Date.MinValue, which is what Nothing means for a Date.
    ''' DtLmc is a separate argument from the DtLmcInicial and DtLmcFinal pair.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtLmc As Date = Nothing, Optional ByVal DtLmcInicial As Date = Nothing, Optional ByVal DtLmcFinal As Date = Nothing, Optional ByVal NmProduto As String = "") As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO)
    ''' <summary>
    ''' Takes the whole LmcBO rather than the three key fields.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO) As Boolean  'CLASSE localTableG
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
#End Region

#Region " COMPLEMENTAR "
    ''' <summary>
    ''' ficha de relatorio NF ou imprime propria ?
    ''' </summary>
    ''' <remarks>a classe terá influência de Periférico ? </remarks>
    Sub _incluirTermoLMC(ByRef BDados As BancoDeDados, ByVal NoLivro As Integer, _
                         ByVal QtPaginas As Integer, _
                         ByVal NoPaginaInicial As Integer, _
                         ByVal NoPaginaFinal As Integer, _
                         ByVal NmCombustivel As String, ByVal NmPessoa As String, ByVal DsEndereco As String, _
                         ByVal NmCidade As String, ByVal NmUF As String, ByVal CdCgcCpf As String, _
                         ByVal CdIEstRg As String, ByVal NmDistribuidora As String, _
                         ByVal QtCapacidadeTanque As Decimal, _
                         ByVal DsDataAberturaExtenso As String, _
                         ByVal DsDataFechamentoExtenso As String)
    ''' <summary>
    ''' Rotina temporária especialmente para funcionamento emergencial do LMC
    ''' </summary>
    Function _obterDataUltimoLmc(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
	''' <summary>
    ''' Identifica os mesmos produtos nas duas tabelas e retorna o resultado da movimentacao por preco x resultado por bico
    ''' </summary>
    Function _estoqueLmcXSisTubulacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As System.Data.Common.DbDataReader
	''' <summary>
	''' Arguments are ByVal here and there is no CdProduto, unlike the keyed members above.
	''' </summary>
	Function _obterQuantidadeDeRegistro(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Integer
	
#End Region

End Interface
