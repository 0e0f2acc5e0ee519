' Declares the data-access contract for records keyed by CdConciliacaoOFX and CdPessoaUsuaria: an
' optional-criteria query, lookup, insert, update, delete, an existence test and a checksum-number
' read. It declares no PAF checksum members.
Imports System.Data.Common
Public Interface IConciliacaoOFXDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' CdUsuario is only a query criterion and is not part of the two-code key taken by _obter,
   ''' _excluir, _existe and _obterNoCheckSum.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdConciliacaoOFX as Integer = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal CdUsuario as Integer = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliacaoOFX as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoOFXBO As ConciliacaoOFXBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoOFXBO As ConciliacaoOFXBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliacaoOFX as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliacaoOFX as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliacaoOFX as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Integer

End Interface
