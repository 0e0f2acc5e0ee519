''' <summary>
''' Declares data access for EDI sales summary types: a query by optional type text or card
''' administrator, plus lookup, insert, update, delete, existence and checksum calls addressed by a
''' two-part key.
''' </summary>
Public Interface ITipoResumoVendaEDIDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DsTipoNaAdministradoraEDI As String = "",
                        Optional ByVal IdAdministradoraCartao As Integer = 0) As System.Data.Common.DbDataReader
    ''' <summary>
    ''' The key pairs a String, DsTipoNaAdministradoraEDI, with IdAdministradoraCartao, both ByRef.
    ''' The same pair, in that order, appears in _excluir, _existe and _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TipoResumoVendaEDIBO As TipoResumoVendaEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef DsTipoNaAdministradoraEDI As String, ByRef IdAdministradoraCartao As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef DsTipoNaAdministradoraEDI As String,
                     ByRef IdAdministradoraCartao As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef DsTipoNaAdministradoraEDI As String,
                              ByRef IdAdministradoraCartao As Integer) As Integer
End Interface
