' Declares the data-access contract for records linking a payable account to an incoming note. The
' five-part key is supplier, person, Byte note type, payable number and note number. Besides
' query, lookup, insert, update, delete, an existence test, a checksum read and PAF checksum
' upkeep, it can look up the payable number from the note's identity.
Imports System.Data.Common
Public Interface IContaAPagarDeNotaEntradaDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' IdDocumentoFornecedor is only a criterion and is not among the five key codes. CdTipoNF is a
   ''' Byte, so its values lie between 0 and 255.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdFornecedor as Integer = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal CdTipoNF as Byte = 0, _
      Optional ByVal NoContasAPagar as Integer = 0, _
      Optional ByVal NoNota as Integer = 0, _
      Optional ByVal IdDocumentoFornecedor as String = "" _
      ) As DbDataReader
   ''' <summary>
   ''' The key order is supplier, person, note type, payable number, note number, all ByRef. The
   ''' same order is repeated by _excluir, _existe and _obterNoCheckSum.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdFornecedor as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdTipoNF as Byte , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoNota as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdFornecedor as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdTipoNF as Byte , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoNota as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdFornecedor as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdTipoNF as Byte , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoNota as Integer _
   ) As Boolean
   ''' <summary>
   ''' Takes the note identity, meaning the key without NoContasAPagar, and returns an Integer. This
   ''' lets a caller find the payable number before calling the five-code members.
   ''' </summary>
   Function _obterNoContasAPagar(ByRef BDados As BancoDeDados, ByRef CdFornecedor as Integer, ByRef CdPessoaUsuaria as Integer, ByRef CdTipoNF as Byte, ByRef NoNota as Integer) As Integer
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdFornecedor as Integer , _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef CdTipoNF as Byte , _
      ByRef NoContasAPagar as Integer , _
      ByRef NoNota as Integer _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO as ContaAPagarDeNotaEntradaBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarDeNotaEntradaBO as ContaAPagarDeNotaEntradaBO) As Boolean

End Interface
