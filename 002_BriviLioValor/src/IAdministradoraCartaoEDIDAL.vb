' Declares create, read, update, delete, existence and checksum access for EDI card administrator
' records keyed by a single integer code and searchable by that code or by name.
Imports System.Data.Common

Public Interface IAdministradoraCartaoEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters are optional, with 0 and empty text as their unset values.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal NmAdministradoraCartaoEDI As String = "") As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As Integer

End Interface
