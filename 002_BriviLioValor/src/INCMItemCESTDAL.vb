' Declares the data-access contract for NCMItemCEST records, keyed by CdCEST plus four NCM codes:
' CdNCMCapitulo, CdNCMItem, CdNCMPosicao and CdNCMSubPosicao. Members take the BancoDeDados handle
' first, return reads as a DbDataReader and write an NCMItemCESTBO. PAF checksum calls work per
' record with the object or per table with only the handle.
Imports System.Data.Common

Public Interface INCMItemCESTDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' Every numeric filter defaults to -1 and CdCEST to empty, so 0 passed explicitly differs from
  ''' an omitted argument.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Int32 = - 1, Optional ByVal CdNCMItem As Int32 = - 1, Optional ByVal CdNCMPosicao As Int32 = - 1, Optional ByVal CdNCMSubPosicao As Int32 = - 1) As DbDataReader
  ''' <summary>
  ''' The five ByRef values recur in the same order in _excluir, _existe and _obterNoCheckSum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Integer

  'Alterações para o PAF
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO) As Boolean

End Interface
