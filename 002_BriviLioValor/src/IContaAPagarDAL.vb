' Declares the data-access contract for payable accounts keyed by CdPessoaUsuaria and
' NoContasAPagar. It covers a wide optional-criteria query, lookup, insert, update, delete, an
' existence test, a checksum-number read and PAF checksum upkeep. It adds three checks run before
' deletion or change, a query of open payables due up to a date, an update of launch dates by note
' identity, and a sum of payments. Only this interface also imports BriviLio.Valor.Comum.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Public Interface IContaAPagarDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Launch and due dates are each given as an initial/final pair defaulting to #0:00:00#, which
   ''' is midnight of 1 January 0001. CdFPag and NoSituacao are Bytes limited to 0 to 255, and
   ''' supplier criteria can be given by code, document or name.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdFornecedor as Integer = 0, _
      Optional ByVal CdFPag as Byte = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal DtLancamentoInicial as Date = #0:00:00#, _
      Optional ByVal DtLancamentoFinal as Date = #0:00:00#, _
      Optional ByVal DtVencimentoInicial as Date = #0:00:00#, _
      Optional ByVal DtVencimentoFinal as Date = #0:00:00#, _
      Optional ByVal IdDocumentoFornecedor as String = "", _
      Optional ByVal NoContasAPagar as Integer = 0, _
      Optional ByVal NoDespesa as Integer = 0, _
      Optional ByVal NoSituacao as Byte = 0, _
      Optional ByVal NmFornecedor as String = "" _
      ) As DbDataReader
   ''' <summary>
   ''' The key is the two codes ByRef, in the order person, payable number.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarBO As ContaAPagarBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAPagarBO As ContaAPagarBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdPessoaUsuaria as Integer , _
      ByRef NoContasAPagar as Integer _
   ) As Integer

   ''' <summary>
   ''' This check and the next two return Object rather than Boolean. Callers must cast or test the
   ''' returned value, whose form is set by the implementation.
   ''' </summary>
   Function _validarExclusaoDaContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoContasAPagar As Integer) As Object
   Function _validarExclusaoOuAlteracaoDaContaAPagarDeDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoContasAPagar As Integer) As Object
   ''' <summary>
   ''' Separate variants exist for payables tied to an expense and to an incoming note, matching the
   ''' two linked-record interfaces that follow.
   ''' </summary>
   Function _validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria As Integer, _
      ByVal NoContasAPagar As Integer _
    ) As Object

   ''' <summary>
   ''' Record-level upkeep takes the whole ContaAPagarBO, while the table-level pair takes only
   ''' BDados.
   ''' </summary>
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarBO as ContaAPagarBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarBO as ContaAPagarBO) As Boolean

   'Ocorrendo dentro do motor dos boletos bancários
   Function _contaAPagarEmAbertoVencimentoMenorIgualA(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria as Integer, ByVal DtVencimento as date) As DbDataReader
   'Usado ao Receber chances em nota de entrada.
   Sub _atualizarDataLancamentoContaAPagar( _
      ByRef BDados As BancoDeDados, _
      ByVal CdPessoaUsuaria As Integer, _
      ByVal CdTipoNF As Integer, _
      ByVal CdFornecedor As Integer, _
      ByVal NoNota As Integer _
   )
   ''' <summary>
   ''' Returns a Decimal for one payable, identified by the same two key codes passed ByVal.
   ''' </summary>
   Function _somaDosPagamentos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoContasAPagar As Integer) As Decimal
End Interface
