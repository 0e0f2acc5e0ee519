' Declares the data-access contract for ModeloBomba records, keyed by the single CdModeloBomba.
' Members take the BancoDeDados handle first, return reads as a DbDataReader and write a
' ModeloBombaBO. PAF checksum update and validate calls work per record or per table.
Imports System.Data.Common

Public Interface IModeloBombaDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModeloBomba As Int32 = 0) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As Integer

	'Alterações para o PAF
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO)
	''' <summary>
	''' The table-level pair takes only the handle, while the record-level pair takes the business
	''' object.
	''' </summary>
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO) As Boolean

End Interface
