''' <summary>
''' LogSincronizacao
''' </summary>
Public Interface ILogSincronizacaoDAL

#Region " USUAL "

    ' Baseado na tabela: LogSincronizacao 
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) 'CLASSE localTableG
    ''' <summary>
    ''' Row-level checksum members take a LogSincronizacaoBO, while table-level ones take only
    ''' BDados; each _atualizar has a _validar twin with the same arguments that returns Boolean.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer)
    ''' <summary>
    ''' Takes no date or count, so which rows count as old is fixed inside the implementation and
    ''' callers can't change the cutoff.
    ''' </summary>
    Sub _excluirLogSincronizacaoAntigos(ByRef BDados As BancoDeDados)
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdSincronizacao As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' IdSincronizacao defaults to Nothing, which for an Integer is 0; the two Hr dates default to
    ''' #1/1/0001#, so a range left open on one side carries that date on that side.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DsChave As String = "", Optional ByVal DsEvento As String = "", Optional ByVal HrSincronizacaoInicial As Date = Nothing, Optional ByVal HrSincronizacaoFinal As Date = Nothing, Optional ByVal IdSincronizacao As Integer = Nothing, Optional ByVal NmTabela As String = "") As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO)
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LogSincronizacaoBO As LogSincronizacaoBO) As Boolean  'CLASSE localTableG
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
#End Region

End Interface
