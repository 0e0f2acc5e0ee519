' Declares the data-access contract for records linking a receivable account to a revenue entry.
' Its key extends the receivable key (receivable code, person) with NoReceita. It covers an
' optional-criteria query, lookup, insert, update, delete, an existence test, a checksum-number
' read and PAF checksum upkeep.
Imports System.Data.Common
Public Interface IContaAReceberDeReceitaDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' The three criteria default to 0 and mirror the key, so a caller can select by receivable or
   ''' by revenue number within a person.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdContaAReceber as Integer = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NoReceita as Integer = 0 _
      ) As DbDataReader
   ''' <summary>
   ''' Key order is receivable, person, revenue, all ByRef, and it is repeated by _excluir, _existe
   ''' and _obterNoCheckSum.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoReceita as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoReceita as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoReceita as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoReceita as Integer _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberDeReceitaBO as ContaAReceberDeReceitaBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberDeReceitaBO as ContaAReceberDeReceitaBO) As Boolean

End Interface
