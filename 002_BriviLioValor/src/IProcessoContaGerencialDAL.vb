''' <summary>
''' Declares database access for rows keyed by the single Integer CdProcessoContaGerencial, with no
''' CdPessoaUsuaria anywhere in the key. It offers lookup, fetch, insert, update, delete, existence
''' and checksum members. Four PAF checksum routines work per record, from a
''' ProcessoContaGerencialBO, or per table, from the connection only.
''' </summary>
Public Interface IProcessoContaGerencialDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdProcessoContaGerencial As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdProcessoContaGerencial As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProcessoContaGerencial As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdProcessoContaGerencial As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdProcessoContaGerencial As Integer) As Integer


    ' Rotinas do PAF
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO)
    ''' <summary>
    ''' The table-level routines take only the connection. The record-level ones need the BO, passed
    ''' ByRef.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProcessoContaGerencialBO As ProcessoContaGerencialBO) As Boolean

End Interface
