' Declares the data-access contract for warehouse-transfer items, addressed by CdPessoaUsuaria,
' CdTransferenciaAlmoxarifado and NoItemTransferenciaAlmoxarifado. Unlike the sibling interfaces
' in this group, it declares no _consultarIdentificador and no PAF checksum update or validate
' members. Only _obterNoCheckSum remains, alongside lookups returning DbDataReader, writes taking
' an ItemTransferenciaAlmoxarifadoBO, and an item-number query per transfer.
Imports System.Data.Common

Public Interface IItemTransferenciaAlmoxarifadoDAL

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal NoItemTransferenciaAlmoxarifado As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Boolean

	''' <summary>
	''' Here, as in the other interfaces, the checksum comes back as an Integer for one three-part
	''' key. Callers that need validation must compare it themselves, since no validate member is
	''' declared.
	''' </summary>
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As Integer
    ''' <summary>
    ''' BancoDeDados is written with its full namespace, but inside BriviLio.Valor it names the same
    ''' type used elsewhere.
    ''' </summary>
    Function _obterNoItemTransferenciaAlmoxarifado(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer) As Integer

End Interface
