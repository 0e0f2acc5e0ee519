''' <summary>
''' MFDItensCadastrados
''' </summary>
Public Interface IMFDItensCadastradosDAL

#Region " USUAL "

    ''' <summary>
    ''' Keyed members take the string Codigo ByRef; _consultar defaults it to an empty string, which
    ''' looks the same as passing one.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef Codigo As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef Codigo As String) As Boolean
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDItensCadastradosBO As MFDItensCadastradosBO)
    Function _obter(ByRef BDados As BancoDeDados, ByRef Codigo As String) As System.Data.Common.DbDataReader
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef Codigo As String) As Integer 'CLASSE localTableG
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal Codigo As String = "") As System.Data.Common.DbDataReader
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDItensCadastradosBO As MFDItensCadastradosBO)

#End Region

#Region " COMPLEMENTAR "

    ''' <summary>
    ''' Overloads the keyed _excluir with BDados alone, so a call that leaves out Codigo compiles
    ''' and binds here.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados)

#End Region

End Interface
