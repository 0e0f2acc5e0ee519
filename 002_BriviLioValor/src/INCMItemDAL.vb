' Declares the data-access contract for NCMItem records, keyed by CdNCMCapitulo, CdNCMItem,
' CdNCMPosicao and CdNCMSubPosicao. Reads return a DbDataReader and writes take an NCMItemBO.
' Record- and table-level PAF checksum calls come in update and validate pairs.
Imports System.Data.Common

Public Interface INCMItemDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' All four filters default to -1, leaving 0 usable as an explicit value.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCMCapitulo As Int32 = - 1, Optional ByVal CdNCMItem As Int32 = - 1, Optional ByVal CdNCMPosicao As Int32 = - 1, Optional ByVal CdNCMSubPosicao As Int32 = - 1) As DbDataReader
  ''' <summary>
  ''' The parameter order here differs from the NCM hierarchy order implied by the names, with
  ''' CdNCMItem second. The same order repeats in _excluir, _existe and _obterNoCheckSum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32, ByRef CdNCMItem As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Integer

	'Alterações para o PAF
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO) As Boolean
End Interface
