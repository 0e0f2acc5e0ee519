' Declares the data-access contract for records keyed by agency, bank, account and using-person
' codes. Its members cover a query with optional criteria, single-record lookup, insert, update,
' delete, an existence test, a checksum-number read, PAF checksum upkeep at record and table
' level, and a balance update. Every member takes a BancoDeDados ByRef as its first argument, so
' the caller supplies the database object on each call. _obter, _excluir, _existe and
' _obterNoCheckSum take the same four key codes ByRef, in the order agency, bank, account, using
' person.
Imports System.Data.Common
Public Interface IConBanDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' IcUtilizaChequeTroco defaults to -1, while the other integer criteria default to 0. An
   ''' implementation can therefore tell an explicit 0 apart from an omitted argument. The caller
   ''' must close the returned DbDataReader.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdAgencia as Integer = 0, _
      Optional ByVal CdBanco as Integer = 0, _
      Optional ByVal CdClienteBanco as Integer = 0, _
      Optional ByVal CdConBan as Integer = 0, _
      Optional ByVal CdConta as Integer = 0, _
      Optional ByVal CdContaCMC7 as String = "", _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal NmCorrentista as String = "", _
      Optional ByVal NmGerente as String = "", _
      Optional ByVal IcUtilizaChequeTroco as Integer = -1 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConBanBO As ConBanBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConBanBO As ConBanBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Integer

   ''' <summary>
   ''' The record-level pair takes the whole ConBanBO instead of key codes, while the table-level
   ''' pair takes only BDados.
   ''' </summary>
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConBanBO as ConBanBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConBanBO as ConBanBO) As Boolean

   ''' <summary>
   ''' Here the codes are ByVal and ordered person, bank, agency, account. Positional calls must not
   ''' copy the argument order used by _obter.
   ''' </summary>
   Function _AtualizaSaldoConBan( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria as Integer, _
      ByVal CdBanco as Integer, _
      ByVal CdAgencia as Integer, _
      ByVal CdConta as Integer, _
      ByVal DtBaseAtualizacaoSaldo as Date _
   ) As Integer
End Interface
