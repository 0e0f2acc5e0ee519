' Declares the data-access contract for MedidaTanque records, keyed by a Decimal QtCentimetros and
' a Byte TpMedidaTanque. Members take the BancoDeDados handle first, return reads as a
' DbDataReader and write a MedidaTanqueBO. PAF checksum update and validate calls cover single
' records and the whole table.
Imports System.Data.Common

Public Interface IMedidaTanqueDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' Both filters default to 0, the Decimal one as well as the Byte one.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal QtCentimetros As Decimal = 0, Optional ByVal TpMedidaTanque As Byte = 0) As DbDataReader
  ''' <summary>
  ''' The Decimal and Byte pair recurs ByRef in _excluir, _existe and _obterNoCheckSum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte)
  Function _existe(ByRef BDados As BancoDeDados, ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef QtCentimetros As Decimal, ByRef TpMedidaTanque As Byte) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidaTanqueBO As MedidaTanqueBO) As Boolean

End Interface
