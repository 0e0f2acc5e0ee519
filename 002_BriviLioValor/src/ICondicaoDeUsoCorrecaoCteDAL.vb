' Declares the data-access contract for records keyed by a conditions code and CdPessoaUsuaria. It
' covers an optional-criteria query, lookup, insert, update, delete, an existence test and a
' checksum-number read. No PAF checksum members are declared.
Imports System.Data.Common
Public Interface ICondicaoDeUsoCorrecaoCteDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' The key parameter is spelled CdCondecaoDeUsoCorrecaoCte, unlike the interface name. Calls
   ''' using named arguments must use this exact spelling.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdCondecaoDeUsoCorrecaoCte as Integer = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdCondecaoDeUsoCorrecaoCte as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdCondecaoDeUsoCorrecaoCte as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdCondecaoDeUsoCorrecaoCte as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdCondecaoDeUsoCorrecaoCte as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Integer

End Interface
