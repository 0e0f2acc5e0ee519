''' <summary>
''' Interface com a definição de cada função da LocalRelatorioMostradoDAL
''' </summary>
Public Interface ILocalRelatorioMostradoDAL

    ''' <summary>
    ''' recupera a locacao do relatório na pasta
    ''' nmlocalrelatorio
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As System.Data.Common.DbDataReader

    ''' <summary>
    ''' Executa a inclusao de um local de relatório
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO)

    ''' <summary>
    ''' Executa a alteração de um local de relatório
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LocalRelatorioMostradoBO As LocalRelatorioMostradoBO)

    ''' <summary>
    ''' exclui um local de relatorio
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String)

    ''' <summary>
    ''' Verifica a existencia deste local de relatório
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As Boolean

    ''' <summary>
    ''' recupera o código do check sum
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef DsLocalRelatorio As String) As Integer

    ''' <summary>
    ''' faz a consulta dentro do banco de dados
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, _
                        Optional ByVal DsLocalRelatorio As String = "") As System.Data.Common.DbDataReader

    ''' <summary>
    ''' recupera o identificador
    '''  Select Max | Top obtem valor no Banco
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

End Interface
