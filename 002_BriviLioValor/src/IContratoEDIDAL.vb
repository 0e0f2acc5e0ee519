Imports System.Data.Common
''' <summary>
''' Contract for ContratoEDI records identified by the triple CdAdministradoraCartaoEDI,
''' CdBandeiraCartaoEDI and CdPessoaUsuaria, with no checksum members.
''' </summary>
Public Interface IContratoEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' CdBandeiraCartaoEDI defaults to -1 while the other Integer filters default to 0, so a
    ''' bandeira of 0 can be requested explicitly. The two Date bounds default to Nothing, which in
    ''' Visual Basic is DateTime.MinValue rather than a null.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtInicioUtilizacaoEDIInicial As Date = Nothing, Optional ByVal DtInicioUtilizacaoEDIFinal As Date = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContratoEDIBO As ContratoEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContratoEDIBO As ContratoEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
End Interface
