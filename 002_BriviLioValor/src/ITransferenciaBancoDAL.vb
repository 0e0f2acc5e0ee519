''' <summary>
''' Declares data access for bank transfers keyed by user company and an Integer transfer code.
''' _consultar can filter by a date range and by origin or destination bank entry number. Row and
''' table checksum members can update or validate, with the row members working from a
''' TransferenciaBancoBO.
''' </summary>
Public Interface ITransferenciaBancoDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Both date bounds default to #12:00:00 AM#, that is Date.MinValue in Visual Basic. The origin
	''' and destination entry numbers default to 0 like the codes.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaBanco As Integer = 0, Optional ByVal DtTransferenciaBancoInicial As Date = #12:00:00 AM#, Optional ByVal DtTransferenciaBancoFinal As Date = #12:00:00 AM#, Optional ByVal NoLanCcBancariaDestino As Integer = 0, Optional ByVal NoLanCcBancariaOrigem As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaBanco As Integer) As Integer	
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO)
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TransferenciaBancoBO As TransferenciaBancoBO) As Boolean
End Interface
