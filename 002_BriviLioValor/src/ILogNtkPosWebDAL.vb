''' <summary>
''' LogNtkPOSWeb
''' </summary>
Public Interface ILogNtkPosWebDAL

#Region " USUAL "

    ' Baseado na tabela: LogNtkPOSWeb 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer)
    ''' <summary>
    ''' The key is CdPessoaUsuaria and NoLogNtkPosWeb, taken ByRef and in the same order by each
    ''' keyed member.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogNtkPosWebBO As LogNtkPosWebBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkPosWeb As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' NoTransacaoTEF is a filter beyond the two key columns; all three default to 0, so a
    ''' positional call must supply both key filters before it reaches NoTransacaoTEF, or it must
    ''' name it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLogNtkPosWeb As Integer = 0, Optional ByVal NoTransacaoTEF As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogNtkPosWebBO As LogNtkPosWebBO)

#End Region

End Interface
