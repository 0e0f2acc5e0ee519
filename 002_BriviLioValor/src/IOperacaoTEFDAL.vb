' Declares the data-access contract for records keyed by NmRede (a String) and NoTipoTransacao (a
' Byte, 0 to 255). Unlike its neighbours, it declares _obterNoCheckSum but no PAF update or
' validation members.
Imports System.Data.Common

Public Interface IOperacaoTEFDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdTipoRecebimento filters _consultar but is not part of the key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdTipoRecebimento As Byte = 0, Optional NmRede As String = "", Optional NoTipoTransacao As Byte = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef OperacaoTEFBO As OperacaoTEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef OperacaoTEFBO As OperacaoTEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte)
    Function _existe(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmRede As String, ByRef NoTipoTransacao As Byte) As Integer

End Interface
