''' <summary>
''' Declares data access for warehouse transfers keyed by user company and an Integer transfer code.
''' _consultar filters by entry and exit warehouse, employee code or name, date range and sync flag.
''' There are no checksum members.
''' </summary>
Public Interface ITransferenciaAlmoxarifadoDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' The date bounds default to #12:00:00 AM#, which Visual Basic reads as Date.MinValue.
	''' IcSincronizado defaults to 0, not the -1 used by flags in sibling contracts.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAlmoxarifadoEntrada As Integer = 0, Optional ByVal CdAlmoxarifadoSaida As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal DtTransferenciaAlmoxarifadoInicial As Date = #12:00:00 AM#, Optional ByVal DtTransferenciaAlmoxarifadoFinal As Date = #12:00:00 AM#, Optional ByVal NmFuncionario As String = "", Optional ByVal IcSincronizado As Integer = 0) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As Integer	
End Interface
