' Declares the data-access contract for expense items, addressed by CdPessoaUsuaria, CdSeqDespesa
' and NoItemDespesa. Most members take BancoDeDados ByRef, return DbDataReader for lookups, and
' pair record and table checksum operations around an ItemDespesaBO. The last member is the only
' one taking its database argument ByVal.
Imports System.Data.Common

Public Interface IItemDespesaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqDespesa As Integer = 0, Optional ByVal NoItemDespesa As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO) As Boolean

	''' <summary>
	''' BDados is ByVal here, so an implementation cannot replace the caller's BancoDeDados
	''' reference, unlike every other member of this interface. The name is written as declared and
	''' must be matched exactly by implementers and callers.
	''' </summary>
	Function _obeterNoItemDespesa(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSeqDespesa As Integer) As Integer
End Interface
