' Declares the data-access contract for accounting accounts keyed by CdPessoaUsuaria and the
' String DsIdentificacaoContaContabil. It covers an optional-criteria query, lookup, insert,
' update, delete, an existence test and a checksum-number read. No PAF checksum members are
' declared.
Imports System.Data.Common
Public Interface IContaContabilDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Two identification strings can be passed, DsIdentificacaoContaContabil and
   ''' DsIdentificacaoContaContabil2. String criteria default to "", the integer ones to 0, and
   ''' DtInclusaoOuAlteracao to midnight of 1 January 0001.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal DsContaReferenciadoRFB as String = "", _
      Optional ByVal DsIdentificacaoContaContabil as String = "", _
      Optional ByVal DsIdentificacaoContaContabil2 as String = "", _
      Optional ByVal DsIndicadorConta as String = "", _
      Optional ByVal DtInclusaoOuAlteracao as Date = #0:00:00#, _
      Optional ByVal NmContaContabil as String = "", _
      Optional ByVal NoNatureza as Integer = 0, _
      Optional ByVal NoNivelConta as Integer = 0 _
      ) As DbDataReader
   ''' <summary>
   ''' Part of the key is a String, so the identifier passed must match the stored text for the
   ''' comparison the implementation performs.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DsIdentificacaoContaContabil as String _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaContabilBO As ContaContabilBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaContabilBO As ContaContabilBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DsIdentificacaoContaContabil as String _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DsIdentificacaoContaContabil as String _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DsIdentificacaoContaContabil as String _
   ) As Integer

End Interface
