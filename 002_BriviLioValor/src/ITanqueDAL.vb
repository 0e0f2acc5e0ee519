' Declares data access for Tanque records keyed by CdPessoaUsuaria and a Byte NoTanque, with
' update and validate checksum pairs at record and table level. Key members take NoTanque as a
' Byte, which limits it to 0 through 255, while _obterMedidaRegua and its neighbour take Integers.
' _incluir, _alterar and the record checksum members take a whole TanqueBO.
Imports System.Data.Common
Public Interface ITanqueDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcAtivo defaults to -1 while the other filters default to 0; NoTanque and CdProduto lack
    ''' ByVal, but VB passes them by value anyway.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional NoTanque As Byte = 0, Optional CdProduto As Integer = 0, Optional IcAtivo As Integer = -1) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTanque As Byte) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TanqueBO As TanqueBO) As Boolean
    ''' <summary>
    ''' Takes a Decimal QtCentimetro for one tank and returns a Decimal directly rather than a
    ''' reader.
    ''' </summary>
    Function _obterMedidaRegua(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoTanque As Integer, ByVal QtCentimetro As Decimal) As Decimal
    Function _tanquesLigadosAoSistemaDeTubulacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer) As DbDataReader
End Interface
