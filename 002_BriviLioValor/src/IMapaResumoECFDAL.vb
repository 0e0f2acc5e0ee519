' Declares the data-access contract for MapaResumoECF records, addressed by four values:
' CdPessoaUsuaria, DtMovimento, NoImpressora and QtContReducoes. Every member takes the
' BancoDeDados handle first. Reads return a System.Data.Common DbDataReader, and writes take a
' MapaResumoECFBO. PAF checksum calls come in update and validate pairs, at record level with the
' business object and at table level with only the handle.
Imports System.Data.Common

Public Interface IMapaResumoECFDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32

  ''' <summary>
  ''' Filters the date by a range, unlike the single DtMovimento of the key. Both bounds default to
  ''' #12:00:00 AM#, the VB literal for midnight of 1 January 0001. NoImpressora defaults to the
  ''' Byte 0.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados _
   , Optional ByVal CdPessoaUsuaria As Int32 = 0 _
   , Optional ByVal DtMovimentoInicial As DateTime = #12:00:00 AM# _
   , Optional ByVal DtMovimentoFinal As DateTime = #12:00:00 AM# _
   ,Optional ByVal NoImpressora As Byte = 0, Optional ByVal QtContReducoes As Int32 = 0) As DbDataReader

  ''' <summary>
  ''' The same four ByRef parameters recur in _excluir, _existe and _obterNoCheckSum, so one key set
  ''' addresses read, delete, existence and stored checksum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtMovimento As DateTime _
   , ByRef NoImpressora As Byte _
   , ByRef QtContReducoes As Int32) As DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados _
   , ByRef MapaResumoECFBO As MapaResumoECFBO)

  Sub _alterar(ByRef BDados As BancoDeDados _
   , ByRef MapaResumoECFBO As MapaResumoECFBO)

  Sub _excluir(ByRef BDados As BancoDeDados _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtMovimento As DateTime _
   , ByRef NoImpressora As Byte _
   , ByRef QtContReducoes As Int32)

  Function _existe(ByRef BDados As BancoDeDados _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtMovimento As DateTime _
   , ByRef NoImpressora As Byte _
   , ByRef QtContReducoes As Int32) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
   , ByRef CdPessoaUsuaria As Int32 _
   , ByRef DtMovimento As DateTime _
   , ByRef NoImpressora As Byte _
   , ByRef QtContReducoes As Int32) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
   , ByRef MapaResumoECFBO As MapaResumoECFBO)

  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
   , ByRef MapaResumoECFBO As MapaResumoECFBO) As Boolean

End Interface
