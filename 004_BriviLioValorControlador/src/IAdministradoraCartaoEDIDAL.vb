' Declares the data-access contract for AdministradoraCartaoEDIBO records, which
' FabricaDeDados.FabricarAdministradoraCartaoEDIDAL supplies. Reads come back as a DbDataReader
' for the caller to consume and close.
Imports System.Data.Common

Public Interface IAdministradoraCartaoEDIDAL

    ''' <summary>
    ''' BDados is ByRef here as in every DAL interface, so an implementation may replace the
    ''' caller's BancoDeDados reference, not just use it.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Integer parameters defaulted to Nothing arrive as 0, so an omitted id and an explicit 0 look
    ''' the same to the implementation.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional IdAdministradoraCartao As Integer = Nothing, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal NoLeiauteImportacao As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByVal IdAdministradoraCartao As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados)

    Function _existe(ByRef BDados As BancoDeDados) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

    Function _carregarAdministradoraCartaoEDI(ByRef BDados As BancoDeDados, Optional ByVal IdAdministradoraCartao As Integer = Nothing) As DbDataReader

End Interface
