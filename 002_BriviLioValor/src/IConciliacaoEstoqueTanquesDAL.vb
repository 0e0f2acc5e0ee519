' Declares the data-access contract for tank conciliation records keyed by using person,
' conciliation date and a Byte tank number. The key order differs from the pipeline-system
' interface, where the date comes last. Beyond the usual query, lookup, insert, update, delete,
' existence test, checksum read and PAF checksum upkeep, it declares members to save, read and
' delete conciliation results.
Imports System.Data.Common
Public Interface IConciliacaoEstoqueTanquesDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' NoTanque is a Byte, limited to 0 to 255. An omitted DtConciliacao arrives as #0:00:00#, which
   ''' is midnight of 1 January 0001.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal DtConciliacao as Date = #0:00:00#, _
      Optional ByVal NoTanque as Byte = 0 _
      ) As DbDataReader
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DtConciliacao as Date , _
      ByRef NoTanque as Byte _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DtConciliacao as Date , _
      ByRef NoTanque as Byte _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DtConciliacao as Date , _
      ByRef NoTanque as Byte _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef DtConciliacao as Date , _
      ByRef NoTanque as Byte _
   ) As Integer

   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueTanquesBO as ConciliacaoEstoqueTanquesBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ConciliacaoEstoqueTanquesBO as ConciliacaoEstoqueTanquesBO) As Boolean

   ''' <summary>
   ''' Works on a person and date without any tank number, and additionally receives the code of the
   ''' employee CdFuncionarioFez. All of its arguments are ByVal.
   ''' </summary>
   Sub _salvarConciliacaoEstoqueTanques( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria As Integer, _
      ByVal DtConciliacao As Date, _
      ByVal CdFuncionarioFez As Integer)
   ''' <summary>
   ''' Takes two separate dates, DtConciliacao and DtEstoque, both ByVal. The caller must close the
   ''' returned reader.
   ''' </summary>
   Function _consultarResultadoConciliacaoEstoqueTanques( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria As Integer, _
      ByVal DtConciliacao As Date, _
      ByVal DtEstoque As Date) As DbDataReader
   ''' <summary>
   ''' Receives only the using-person code, with no date or tank. Its name ties it to the
   ''' ConciliacaoEstoqueSisTubulacao records of the neighbouring interface.
   ''' </summary>
   Sub _deletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacao( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria As Integer)
End Interface
