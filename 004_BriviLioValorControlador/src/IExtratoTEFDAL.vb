''' <summary>
''' Declares data access for TEF statement rows: lookup by IdExtratoTef, a query, a lookup combining
''' IdTefHouse, DsCNPJ and an id, and insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface IExtratoTEFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdExtratoTef As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdExtratoTef As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ExtratoTEFBO As ExtratoTEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ExtratoTEFBO As ExtratoTEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdExtratoTef As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdExtratoTef As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdExtratoTef As Integer) As Integer

    ''' <summary>
    ''' IdExtratoTef is a Long here but an Integer in every other member of this interface. All
    ''' three arguments are ByVal, and the returned reader must be disposed by the caller.
    ''' </summary>
    Function _consultarExtratoTEFE(ByRef BDados As BancoDeDados,
                                   ByVal IdTefHouse As Integer,
                                   ByVal DsCNPJ As String,
                                   ByVal IdExtratoTef As Long) As System.Data.Common.DbDataReader


End Interface
