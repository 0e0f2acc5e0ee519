' Declares the data-access contract for records keyed by CdPessoaUsuaria and NoColetaDeSangria. It
' covers an optional-criteria query, lookup, insert, update, delete, an existence test and a
' checksum-number read. It also declares upkeep and validation of the PAF checksums for a single
' record and for the whole table.
Imports System.Data.Common
Public Interface IConferenciaDeColetaDeSangriaDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Both criteria default to 0, and they are the same two codes that make up the key.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NoColetaDeSangria as Integer = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoColetaDeSangria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoColetaDeSangria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoColetaDeSangria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoColetaDeSangria as Integer _
   ) As Integer

   ''' <summary>
   ''' Record-level upkeep receives the business object by reference, so the implementation reads
   ''' the record's values from it rather than from key codes.
   ''' </summary>
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConferenciaDeColetaDeSangriaBO as ConferenciaDeColetaDeSangriaBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   ''' <summary>
   ''' Table-level validation needs only BDados and reports its result as a single Boolean.
   ''' </summary>
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConferenciaDeColetaDeSangriaBO as ConferenciaDeColetaDeSangriaBO) As Boolean

End Interface
