''' <summary>
''' Declares data access for CEP records keyed by the CdEp string rather than a number, with no user
''' code in any key. In _consultar, text filters default to the empty string and numeric filters to
''' 0.
''' </summary>
Public Interface ICEPDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBairro As Integer = Nothing, Optional ByVal CdCidade As Integer = Nothing, Optional ByVal CdEp As String = "", Optional ByVal CdTipoLogradouro As Integer = Nothing, Optional ByVal NmLogradouro As String = "") As Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef CEPBO As CEPBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef CEPBO As CEPBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEp As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Int32
End Interface
