''' <summary>
''' Declares database access for PonVen rows keyed by CdPessoaUsuaria and CdPonVen. Fetch, delete,
''' existence and checksum each take that pair in the same order. _consultar can also filter by
''' CdCaixa and NmPonVen. Four PAF checksum routines work per record, from a PonVenBO, or per table,
''' from the connection only, and the validation routines return a Boolean.
''' </summary>
Public Interface IPonVenDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdCaixa and NmPonVen are filters only. Filter order differs from key order, so pass them by
    ''' name to avoid mixing CdPessoaUsuaria and CdPonVen.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdCaixa As Integer = 0, _
                                Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                Optional ByVal CdPonVen As Integer = 0, _
                                Optional ByVal NmPonVen As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                       ByRef CdPessoaUsuaria As Integer, _
                       ByRef CdPonVen As Integer) As System.Data.Common.DbDataReader


    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdPonVen As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>           
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdPonVen As Integer) As Boolean
    Function _obterNoCheckSum( _
                               ByRef BDados As BancoDeDados, _
                               ByRef CdPessoaUsuaria As Integer, _
                               ByRef CdPonVen As Integer) As Integer

    ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO)
    ''' <summary>
    ''' This is a table-level update that takes no key or BO, only the connection.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO) As Boolean

End Interface
