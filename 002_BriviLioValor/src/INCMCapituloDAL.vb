' Declares the data-access contract for NCMCapitulo records, keyed by the single CdNCMCapitulo.
' Reads return a DbDataReader and writes take an NCMCapituloBO. PAF checksum update and validate
' calls cover single records and the whole table.
Imports System.Data.Common

Public Interface INCMCapituloDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' The default is -1, not 0, so 0 stays distinguishable from an omitted argument.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCMCapitulo As Int32 = - 1) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Int32) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMCapituloBO As NCMCapituloBO) As Boolean

End Interface
