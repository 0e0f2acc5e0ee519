' Declares the data-access contract for records linking a payable account to an expense. Its key
' extends the payable key (person, payable number) with NoDespesa. It covers an optional-criteria
' query, lookup, insert, update, delete, an existence test, a checksum-number read and PAF
' checksum upkeep.
Imports System.Data.Common
Public Interface IContaAPagarDeDespesaDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' The three criteria default to 0 and mirror the key. Passing only NoContasAPagar with a person
   ''' selects by payable, and passing only NoDespesa with a person selects by expense.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NoContasAPagar as Integer = 0, _
      Optional ByVal NoDespesa as Integer = 0 _
      ) As DbDataReader
   ''' <summary>
   ''' Key order is person, payable number, expense number, all ByRef, and it is repeated by
   ''' _excluir, _existe and _obterNoCheckSum.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoDespesa as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoDespesa as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoDespesa as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoDespesa as Integer _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeDespesaBO as ContaAPagarDeDespesaBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeDespesaBO as ContaAPagarDeDespesaBO) As Boolean

End Interface
