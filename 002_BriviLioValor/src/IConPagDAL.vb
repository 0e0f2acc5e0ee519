' Declares the data-access contract for records keyed by CdConPag and CdPessoaUsuaria. It covers
' an optional-criteria query, lookup, insert, update, delete, an existence test, a checksum-number
' read, and update and validation of the PAF record and table checksums. Lookup, delete, existence
' and checksum read all take the two key codes ByRef, in that order.
Imports System.Data.Common
Public Interface IConPagDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' All three criteria default to 0, including NoTipoFaturamento, so passing 0 explicitly reaches
   ''' the implementation exactly as an omitted argument does.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdConPag as Integer = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NoTipoFaturamento as Integer = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConPag as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConPagBO As ConPagBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConPagBO As ConPagBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConPag as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConPag as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdConPag as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConPagBO as ConPagBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConPagBO as ConPagBO) As Boolean

End Interface
