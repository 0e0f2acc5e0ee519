''' <summary>
''' Declares data access for a table keyed by one Integer code, with reads returned as DbDataReader
''' and writes taking a TipoMovimentoKardexBO. Unlike several sibling contracts it has no checksum
''' update or validation, only _obterNoCheckSum.
''' </summary>
Public Interface ITipoMovimentoKardexDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoMovimentoKardex As Integer = 0) As System.Data.Common.DbDataReader
	''' <summary>
	''' A DbDataReader keeps its connection busy until it is closed, so the caller owns the returned
	''' reader and must dispose it.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoMovimentoKardex As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoMovimentoKardexBO As TipoMovimentoKardexBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoMovimentoKardex As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoMovimentoKardex As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoMovimentoKardex As Integer) As Integer	
End Interface
