' Declares the data-access contract for NCMPosicaoCEST records, keyed by CdCEST, CdNCMCapitulo and
' CdNCMPosicao. Members take the BancoDeDados handle first, return reads as a DbDataReader and
' write an NCMPosicaoCESTBO. PAF checksum update and validate calls cover single records and the
' whole table.
Imports System.Data.Common

Public Interface INCMPosicaoCESTDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' The numeric filters default to -1 and CdCEST to an empty string.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Int32 = - 1, Optional ByVal CdNCMPosicao As Int32 = - 1) As DbDataReader
  ''' <summary>
  ''' The three ByRef key values recur in _excluir, _existe and _obterNoCheckSum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32) As Integer
	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMPosicaoCESTBO As NCMPosicaoCESTBO) As Boolean

End Interface
