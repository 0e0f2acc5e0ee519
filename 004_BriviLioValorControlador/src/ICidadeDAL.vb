' Declares data access for CidadeBO records, keyed by the integer CdCidade passed ByRef, with a
' query that filters by code or NmCidade.
Imports System.Data.Common

Public Interface ICidadeDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' An omitted CdCidade arrives as 0, which the implementation cannot tell apart from an
    ''' explicit 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidade As Integer = Nothing, Optional ByVal NmCidade As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Integer

End Interface
