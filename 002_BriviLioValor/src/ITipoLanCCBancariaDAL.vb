Option Strict On
Option Explicit On

Imports System.Data.Common

''' <summary>
''' Data-access contract for TipoLanCCBancariaBO records keyed by the Byte CdTipoLanCCBancaria, with
''' the usual read and write members plus PAF checksum update and validation per record and per
''' table.
''' </summary>
Public Interface ITipoLanCCBancariaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoLanCCBancaria As Byte = 0) As DbDataReader
		''' <summary>
		''' A Byte key allows codes 0 through 255. Under Option Strict On, an Integer argument must
		''' be converted explicitly, and a value such as 300 throws OverflowException in CByte.
		''' </summary>
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoLanCCBancaria As Byte) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoLanCCBancaria As Byte)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoLanCCBancaria As Byte) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoLanCCBancaria As Byte) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO) As Boolean
End Interface
