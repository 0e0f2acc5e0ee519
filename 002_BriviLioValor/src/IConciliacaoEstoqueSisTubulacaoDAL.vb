' Declares the data-access contract for records keyed by using person, a Byte CdSisTubulacao and a
' conciliation date, in that order. It provides an optional-criteria query, lookup, insert,
' update, delete, an existence test, a checksum-number read and PAF checksum upkeep. The key
' members take their codes ByRef, so an implementation could change the caller's variables.
Imports System.Data.Common
Public Interface IConciliacaoEstoqueSisTubulacaoDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Omitting DtConciliacao sends #0:00:00#, which Visual Basic reads as midnight of 1 January
   ''' 0001, the same value as Date.MinValue. CdSisTubulacao is a Byte, so any code passed must lie
   ''' between 0 and 255.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal CdSisTubulacao as Byte = 0, _
      Optional ByVal DtConciliacao as Date = #0:00:00#) As DbDataReader
   ''' <summary>
   ''' Part of the key is a Date, so the value passed must match the stored value including any time
   ''' part the implementation compares.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdSisTubulacao as Byte , _
      ByRef DtConciliacao as Date _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdSisTubulacao as Byte , _
      ByRef DtConciliacao as Date _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdSisTubulacao as Byte , _
      ByRef DtConciliacao as Date _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdSisTubulacao as Byte , _
      ByRef DtConciliacao as Date _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueSisTubulacaoBO as ConciliacaoEstoqueSisTubulacaoBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueSisTubulacaoBO as ConciliacaoEstoqueSisTubulacaoBO) As Boolean

End Interface
