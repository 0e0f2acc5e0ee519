''' <summary>
''' Declares data access for third-party systems: a query by optional key text, id or name, plus
''' lookup, insert, update, delete, existence and checksum calls by IdSistemaTerceiro.
''' </summary>
Public Interface ISistemaTerceiroDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IdSistemaTerceiro defaults to -1, not 0, so passing 0 differs from omitting it. The two
    ''' String criteria default to "".
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DsChaveSistemaTerceiro As String = "",
                        Optional ByVal IdSistemaTerceiro As Integer = -1,
                        Optional ByVal NmSistemaTerceiro As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdSistemaTerceiro As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef SistemaTerceiroBO As SistemaTerceiroBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef SistemaTerceiroBO As SistemaTerceiroBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdSistemaTerceiro As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdSistemaTerceiro As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdSistemaTerceiro As Integer) As Integer
End Interface
