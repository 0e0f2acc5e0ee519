' Declares the data-access contract for consumption records keyed by using person,
' electronic-order number and consumption number. It covers an optional-criteria query, lookup,
' insert, update, delete, an existence test and a checksum-number read, with no PAF checksum
' members.
Imports System.Data.Common
Public Interface IConsumoComandaEletronicaDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' All three criteria default to 0 and match the three key codes. An explicit 0 cannot be told
   ''' apart from an omitted argument.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NoComandaEletronica as Integer = 0, _
      Optional ByVal NoConsumoComandaEletronica as Integer = 0 _
      ) As DbDataReader
   ''' <summary>
   ''' The three-part key, taken ByRef, is shared in this order by _obter, _excluir, _existe and
   ''' _obterNoCheckSum.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoComandaEletronica as Integer , _
      ByRef NoConsumoComandaEletronica as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoComandaEletronica as Integer , _
      ByRef NoConsumoComandaEletronica as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoComandaEletronica as Integer , _
      ByRef NoConsumoComandaEletronica as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoComandaEletronica as Integer , _
      ByRef NoConsumoComandaEletronica as Integer _
   ) As Integer

End Interface
