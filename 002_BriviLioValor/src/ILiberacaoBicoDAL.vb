''' <summary>
''' Classe responsável por gerenciar as operações relacionadas ao objeto LiberacaoBico no banco de dados.
''' </summary>
''' <createddate>05/05/2018</createddate>
''' <lastchangeddate>08/04/2020</lastchangeddate>
Public Interface ILiberacaoBicoDAL

    ' <summary>
    ' Retorna identificador para inclusão de um novo registro de LiberacaoBico
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <returns>Próximo valor a ser usado como identificador</returns>
    ' <createddate>05/05/2018</createddate>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ' <summary>
    ' Retorna uma lista de registros da tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <returns>DbDataReader</returns>
    ' <createddate>05/05/2018</createddate>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal CdAbastecimento As Integer = 0,
                        Optional ByVal CdBico As Byte = 0,
                        Optional ByVal CdCliente As Integer = 0,
                        Optional ByVal CdFuncionario As Integer = 0,
                        Optional ByVal CdLiberacaoBico As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdVeiculo As String = "",
                        Optional ByVal DsIdentificadorRFIDCliente As String = "",
                        Optional ByVal DsIdentificadorRFIDFrentista As String = "",
                        Optional ByVal NoSituacao As Integer = 0) As Common.DbDataReader

    ' <summary>
    ' Retorna um unico registro da tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="CdPessoaUsuaria">Campo Chave no Aplicativo</param>
    ' <param name="CdLiberacaoBico">Campo Chave no Aplicativo</param>
    ' <param name="CdBico">Campo Chave no Aplicativo</param>
    ' <returns>DbDataReader</returns>
    ' <createddate>05/05/2018</createddate>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdBico As Byte, _
                    ByRef CdLiberacaoBico As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

    ' <summary>
    ' Insere um novo registro na tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="LiberacaoBicoBO">Classe LiberacaoBico</param>
    ' <createddate>05/05/2018</createddate>
    Sub _incluir(ByRef BDados As BancoDeDados, _
                 ByRef LiberacaoBicoBO As LiberacaoBicoBO)

    ' <summary>
    ' Altera um registro da tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="LiberacaoBicoBO">Classe LiberacaoBico</param>
    ' <createddate>05/05/2018</createddate>
    Sub _alterar(ByRef BDados As BancoDeDados, _
                 ByRef LiberacaoBicoBO As LiberacaoBicoBO)

    ' <summary>
    ' Exclui um registro da tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="CdPessoaUsuaria">Campo Chave no Aplicativo</param>
    ' <param name="CdLiberacaoBico">Campo Chave no Aplicativo</param>
    ' <param name="CdBico">Campo Chave no Aplicativo</param>
    ' <createddate>05/05/2018</createddate>
    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdBico As Byte, _
                 ByRef CdLiberacaoBico As Integer, _
                 ByRef CdPessoaUsuaria As Integer)

    ' <summary>
    ' Verifica se o registro existe APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="CdPessoaUsuaria">Campo Chave no Aplicativo</param>
    ' <param name="CdLiberacaoBico">Campo Chave no Aplicativo</param>
    ' <param name="CdBico">Campo Chave no Aplicativo</param>
    ' <returns>Boolean</returns>
    ' <createddate>05/05/2018</createddate>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdBico As Byte, _
                     ByRef CdLiberacaoBico As Integer, _
                     ByRef CdPessoaUsuaria As Integer) As Boolean

    ' <summary>
    ' Obtém o número de checksum da tabela APLIBERACAOBICO
    ' </summary>
    ' <param name="BDados">Variável que contém a estrutura do banco de dados em uso</param>
    ' <param name="CdPessoaUsuaria">Campo Chave no Aplicativo</param>
    ' <param name="CdLiberacaoBico">Campo Chave no Aplicativo</param>
    ' <param name="CdBico">Campo Chave no Aplicativo</param>
    ' <returns>Inteiro</returns>
    ' <createddate>05/05/2018</createddate>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                              ByRef CdBico As Byte, _
                              ByRef CdLiberacaoBico As Integer, _
                              ByRef CdPessoaUsuaria As Integer) As Integer

End Interface
