' Declares data access for vehicle records keyed by CdPessoaUsuaria and a String CdVeiculo. It has
' the standard members, PAF checksum members and three vehicle-specific members. The specific
' members take every key ByVal. Two of them return Decimal amounts per client and vehicle, one
' also keyed by a product and the other by a due date.
Imports System.Data.Common

Public Interface IVeiculoDAL

#Region "Métodos Padrão"

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' All five filters are optional: numeric ones default to 0 and String ones to empty. CdVeiculo
    ''' is a String here, not a number.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdVeiculo As String = "", Optional NoSituacaoCredito As Integer = 0, Optional NmCliente As String = "") As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As Integer

#End Region

#Region "PAF"

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO) As Boolean

#End Region

#Region "Métodos Particulares"

    Sub _atualizarClienteNoVeiculo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdVeiculo As String)

    Function _consultarQtPermitidaPorCentroDeCusto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdVeiculo As String, ByVal CdProduto As Integer) As Decimal

    ''' <summary>
    ''' DtVencimento is passed as a plain Date value; how it bounds the returned Decimal is left to
    ''' the implementer.
    ''' </summary>
    Function _obterAcumulo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdVeiculo As String, ByVal DtVencimento As Date) As Decimal

#End Region

End Interface
