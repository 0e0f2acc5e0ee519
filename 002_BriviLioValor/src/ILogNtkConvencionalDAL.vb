''' <summary>
''' LogNtkConvencional
''' </summary>
Public Interface ILogNtkConvencionalDAL

#Region " USUAL "

    ' Baseado na tabela: LogNtkConvencional 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer)
    ''' <summary>
    ''' _excluir, _existe, _obter and _obterNoCheckSum share the key CdPessoaUsuaria,
    ''' NoLogNtkConvencional, passed ByRef, so the implementation can change the caller's variables.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogNtkConvencionalBO As LogNtkConvencionalBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Filters default to 0, so key value 0 can't be asked for apart from no filter; the
    ''' DbDataReader returned should be closed by the caller once read.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogNtkConvencional As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogNtkConvencionalBO As LogNtkConvencionalBO)

#End Region

End Interface
