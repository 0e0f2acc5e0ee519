' Declares the data-access contract for sangria collection parameters with one row per
' CdPessoaUsuaria. Rows are read through DbDataReader and written from a
' ParametroColetaDeSangriaBO.
Imports System.Data.Common

Public Interface IParametroColetaDeSangriaDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdAgencia, CdBanco and CdConta are optional filters, while _obter, _excluir and _existe take
    ''' only CdPessoaUsuaria as the key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdAgencia As Integer = Nothing, Optional CdBanco As Integer = Nothing, Optional CdConta As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

End Interface
