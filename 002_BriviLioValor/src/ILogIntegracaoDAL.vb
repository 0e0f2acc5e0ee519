''' <summary>
''' LogIntegracao
''' </summary>
Public Interface ILogIntegracaoDAL

#Region " USUAL "

    ' Baseado na tabela: LogIntegracao 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer)
    ''' <summary>
    ''' Every keyed member here takes the single IdIntegracao ByRef, so an implementation may write
    ''' back to the caller's variable.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogIntegracaoBO As LogIntegracaoBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' IdIntegracao defaults to 0, so passing 0 is the same as leaving the filter out.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdIntegracao As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogIntegracaoBO As LogIntegracaoBO)

#End Region

End Interface
