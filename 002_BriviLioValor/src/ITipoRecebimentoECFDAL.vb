''' <summary>
''' Declares data access for a table keyed by a single Integer code, with one optional filter in
''' _consultar. Reads return DbDataReader objects. Inserts, updates and row checksums use a
''' TipoRecebimentoECFBO, and the table-wide checksum members take only the BancoDeDados.
''' </summary>
Public Interface ITipoRecebimentoECFDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoRecebimentoECF As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoRecebimentoECF As Integer) As Integer	
	''' <summary>
	''' The row-level checksum members take the whole business object, not the key code used by the
	''' other single-row members.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoECFBO As TipoRecebimentoECFBO) As Boolean
End Interface
