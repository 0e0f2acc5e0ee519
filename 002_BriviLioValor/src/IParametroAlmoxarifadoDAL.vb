' Declares the data-access contract for almoxarifado parameters, where CdPessoaUsuaria alone
' identifies a row. It offers query, fetch, insert, update, delete, existence and
' _obterNoCheckSum, but no checksum update or validate members.
Imports System.Data.Common

Public Interface IParametroAlmoxarifadoDAL

#Region "Métodos"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' IcSincronizado is an Integer with a Nothing default, so leaving it out and asking for 0
    ''' reach the implementation as the same value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdAlmoxarifadoCompraInsumo As Integer = Nothing, Optional CdAlmoxarifadoCompraRevenda As Integer = Nothing, Optional CdAlmoxarifadoEntradaProducao As Integer = Nothing, Optional CdAlmoxarifadoSaidaInsumoProducao As Integer = Nothing, Optional CdAlmoxarifadoVendaCfOuNfce As Integer = Nothing, Optional CdAlmoxarifadoVendaNfe As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional IcSincronizado As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer

#End Region

End Interface
