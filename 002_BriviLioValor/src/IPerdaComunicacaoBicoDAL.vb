''' <summary>
''' Declares database access for nozzle communication-loss rows keyed by CdBico,
''' CdPerdaComunicacaoBico and CdPessoaUsuaria. Fetch, delete, existence and checksum each take that
''' triple in the same order. Two extra readers are selected by user alone. Four PAF checksum
''' routines work per record, from a PerdaComunicacaoBicoBO, or per table, from the connection only,
''' and the validation routines return a Boolean.
''' </summary>
Public Interface IPerdaComunicacaoBicoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdBico is a Byte here and in every keyed member, so a nozzle code must fit 0 to 255. A
    ''' larger Integer passed in fails conversion rather than being stored.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdBico As Byte = 0, _
                                Optional ByVal CdPerdaComunicacaoBico As Integer = 0, _
                                Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                       ByRef CdBico As Byte, _
                       ByRef CdPerdaComunicacaoBico As Integer, _
                       ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
               

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdBico As Byte, _
                      ByRef CdPerdaComunicacaoBico As Integer, _
                      ByRef CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdBico As Byte, _
                         ByRef CdPerdaComunicacaoBico As Integer, _
                         ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdBico As Byte, _
                             ByRef CdPerdaComunicacaoBico As Integer, _
                             ByRef CdPessoaUsuaria As Integer) As Integer
    
    ''' <summary>
    ''' This needs only CdPessoaUsuaria, passed ByRef, and returns a DbDataReader that the caller
    ''' must read forward and close.
    ''' </summary>
    Function _consultarIncluirPerdaDeComunicacao(ByRef BDados As BancoDeDados, _
                                                 ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' This has the same single-key shape as _consultarIncluirPerdaDeComunicacao and also returns
    ''' an open DbDataReader.
    ''' </summary>
    Function _consultarFecharPerdaDeComunicacao(ByRef BDados As BancoDeDados, _
                                                 ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader                 
        ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO)
    ''' <summary>
    ''' This works at table level with only the connection, unlike the record-level routine above
    ''' it, which needs a BO.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' The record comes in as a ByRef PerdaComunicacaoBicoBO, and the check is reported through the
    ''' Boolean result.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO) As Boolean


End Interface
