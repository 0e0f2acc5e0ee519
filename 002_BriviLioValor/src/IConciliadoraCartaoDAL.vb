' Declares the data-access contract for records keyed by CdConciliadoraCartao alone, with no
' using-person code in any member. It covers query, lookup, insert, update, delete, an existence
' test and a checksum-number read.
Imports System.Data.Common
Public Interface IConciliadoraCartaoDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' The only query criterion is the key itself, which defaults to 0 when omitted.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdConciliadoraCartao as Integer = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliadoraCartao as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliadoraCartao as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliadoraCartao as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConciliadoraCartao as Integer _
   ) As Integer

End Interface
