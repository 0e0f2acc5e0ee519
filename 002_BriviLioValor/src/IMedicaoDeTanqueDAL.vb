' Declares the data-access contract for MedicaoDeTanque records, keyed by CdMedicaoDeTanque,
' CdMedidorDeTanque and CdPessoaUsuaria. Every member takes the BancoDeDados handle first, returns
' reads as a DbDataReader and writes a MedicaoDeTanqueBO. PAF checksum update and validate calls
' exist at record and table level, plus a bulk delete.
Imports System.Data.Common

Public Interface IMedicaoDeTanqueDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' All three filters default to 0 when omitted.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMedicaoDeTanque As Int32 = 0, Optional ByVal CdMedidorDeTanque As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Int32, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Int32, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Int32, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Int32, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO) As Boolean

  ''' <summary>
  ''' Takes only the handle, whereas _excluir takes the three key values.
  ''' </summary>
  Sub _ExcluirMedicaoDeTanque(ByRef BDados As BancoDeDados)

End Interface
