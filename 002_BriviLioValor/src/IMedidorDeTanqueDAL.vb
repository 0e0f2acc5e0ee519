' Declares the data-access contract for MedidorDeTanque records, keyed by CdMedidorDeTanque and
' CdPessoaUsuaria. Members take the BancoDeDados handle first, return reads as a DbDataReader and
' write a MedidorDeTanqueBO. Record- and table-level PAF checksum pairs follow, along with a call
' that adds a module message for a tank number.
Imports System.Data.Common

Public Interface IMedidorDeTanqueDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' Both filters default to 0.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMedidorDeTanque As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO) As Boolean
	
	''' <summary>
	''' The handle is ByVal here, unlike the other members. IMensagemModuloSistemaDAL declares a
	''' member of the same name and parameters, but with the handle ByRef.
	''' </summary>
	Sub _incluirMensagemModuloSistema(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoTanque As Int32)
End Interface
