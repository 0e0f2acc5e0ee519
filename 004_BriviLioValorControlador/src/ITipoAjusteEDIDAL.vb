''' <summary>
''' Declares data access for EDI adjustment types: a query by optional card administrator or type,
''' plus lookup, insert, update, delete, existence and checksum calls addressed by a two-part key.
''' </summary>
Public Interface ITipoAjusteEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdAdministradoraCartao As Integer = 0,
                        Optional ByVal IdTipoAjusteEDI As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' IdAdministradoraCartao and IdTipoAjusteEDI together address a row, both ByRef, here and in
    ''' _excluir, _existe and _obterNoCheckSum. Their order is the same in all four.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TipoAjusteEDIBO As TipoAjusteEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TipoAjusteEDIBO As TipoAjusteEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdAdministradoraCartao As Integer,
                     ByRef IdTipoAjusteEDI As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdAdministradoraCartao As Integer,
                              ByRef IdTipoAjusteEDI As Integer) As Integer
End Interface
