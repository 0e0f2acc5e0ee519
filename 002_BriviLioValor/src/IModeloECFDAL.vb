' Declares the data-access contract for ModeloECF records, keyed by the single CdModeloECF.
' Members take the BancoDeDados handle first, return reads as a DbDataReader and write a
' ModeloECFBO. PAF checksum update and validate calls cover single records and the whole table.
Imports System.Data.Common

Public Interface IModeloECFDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' An omitted code defaults to 0.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModeloECF As Int32 = 0) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModeloECF As Int32) As Integer

	'Alterações para o PAF
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloECFBO As ModeloECFBO) As Boolean

End Interface
