''' <summary>
''' LoteArquivoCNAB240
''' </summary>
Public Interface ILoteArquivoCNAB240DAL

#Region " USUAL "

    ' Baseado na tabela: LoteArquivoCNAB240 
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' The key runs CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, with CdPessoaUsuaria
    ''' last unlike most tables; all three are Integer, so a reordered call still compiles.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As Integer 'CLASSE localTableG
    ''' <summary>
    ''' Filters follow the key order and default to 0, so a caller that wants only CdPessoaUsuaria
    ''' must pass the two earlier zeros or name the argument.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdArquivoCNAB240 As Integer = 0, Optional ByVal CdLoteArquivoCNAB240 As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes the whole LoteArquivoCNAB240BO ByRef, so the implementation can replace the caller's
    ''' object reference.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO)

#End Region

End Interface
