' Declares the data-access contract for check consultations keyed by agency, bank, a String
' account and a String document identifier. Besides the usual query, lookup, insert, update,
' delete, existence test, checksum read and PAF checksum upkeep, it asks whether a check may be
' received. Here the account is a String, whereas IConBanDAL takes it as an Integer.
Imports System.Data.Common
Public Interface IConsultaChequeDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Offers two CPF/CGC strings, a CMC7 string and a consultation date, plus a due-date range
   ''' given as initial and final dates. Each date defaults to #0:00:00#, which is midnight of 1
   ''' January 0001.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdAgencia as Integer = 0, _
      Optional ByVal CdBanco as Integer = 0, _
      Optional ByVal CdCgcCpf0 as String = "", _
      Optional ByVal CdCgcCpf1 as String = "", _
      Optional ByVal CdCmc7 as String = "", _
      Optional ByVal CdConta as String = "", _
      Optional ByVal DtConsulta as Date = #0:00:00#, _
      Optional ByVal DtVencimentoInicial as Date = #0:00:00#, _
      Optional ByVal DtVencimentoFinal as Date = #0:00:00#, _
      Optional ByVal NmIdDocumento as String = "" _
      ) As DbDataReader
   ''' <summary>
   ''' Lookup, delete, existence and checksum read take the same four key values ByRef, in the order
   ''' agency, bank, account, document.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as String , _
      ByRef NmIdDocumento as String _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConsultaChequeBO As ConsultaChequeBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConsultaChequeBO As ConsultaChequeBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as String , _
      ByRef NmIdDocumento as String _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as String , _
      ByRef NmIdDocumento as String _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdAgencia as Integer , _
      ByRef CdBanco as Integer , _
      ByRef CdConta as String , _
      ByRef NmIdDocumento as String _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConsultaChequeBO as ConsultaChequeBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConsultaChequeBO as ConsultaChequeBO) As Boolean

   ''' <summary>
   ''' Takes the same four key values as _obter but ByVal, so the caller's variables cannot change,
   ''' and answers with a Boolean.
   ''' </summary>
   Function _verificarSePodeReceberCheque( _
      ByRef BDados As BancoDeDados, _
      ByVal CdAgencia as Integer, _
      ByVal CdBanco as Integer, _
      ByVal CdConta as String, _
      ByVal NmIdDocumento as String _
   ) As Boolean

End Interface
