' Declares data access for Haver records, each named by the pair of haver code and
' CdPessoaUsuaria, which the read, delete, existence and checksum-number members all take. Besides
' the usual CRUD and PAF checksum members, it has one extra member that sets the IcHaverLiquidado
' value of a single record and takes its values ByVal.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Public Interface IHaverDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Omitted filters arrive as 0, the two dates as Date.MinValue (the value Nothing gives a Date),
  ''' and IcHaverLiquidado as -1. For that indicator, an explicit 0 is therefore a different
  ''' argument from leaving it out.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional ByVal CdHaver As Integer = 0,
                      Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal VlHaver As Decimal = 0,
                      Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing,
                      Optional ByVal IcHaverLiquidado As Integer = -1,
                      Optional ByVal NoRecebimentoEmitido As Integer = 0,
                      Optional ByVal NoRecebimentoRecebido As Integer = 0) As Common.DbDataReader


  Function _obter(ByRef BDados As BancoDeDados, ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO) As Boolean

  Sub _alterarSituacaoDoHaver(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdHaver As Integer, IcHaverLiquidado As Integer)
End Interface
