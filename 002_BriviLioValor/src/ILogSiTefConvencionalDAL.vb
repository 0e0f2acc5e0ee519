''' <summary>
''' LogSiTefConvencional
''' </summary>
Public Interface ILogSiTefConvencionalDAL

#Region " USUAL "

    ' Baseado na tabela: LogSiTefConvencional 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer)
    ''' <summary>
    ''' Keyed members take CdPessoaUsuaria and NoLogSitefConvencional ByRef, in that order, so an
    ''' implementation may reassign the caller's variables.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogSitefConvencional As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Both filters default to 0, so 0 can't be asked for as a real value; the returned
    ''' DbDataReader stays the caller's to close.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogSitefConvencional As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogSiTefConvencionalBO As LogSiTefConvencionalBO)

#End Region

End Interface
