' Declares the data-access contract for receivable accounts keyed by CdContaAReceber and
' CdPessoaUsuaria. It covers an optional-criteria query, lookup, insert, update, delete, an
' existence test, a checksum read and PAF checksum upkeep. It also declares a due-date extension
' per client, a billing-quantity query, a test for existing receipts, and the sum of overdue
' amounts for a person.
Imports System.Data.Common
Public Interface IContaAReceberDAL
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' Emission and due dates are each an initial/final pair defaulting to #0:00:00#, which is
   ''' midnight of 1 January 0001. CdOrigem and NoSituacaoPagamento are Bytes, and payer and
   ''' employee are searched by name strings.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados, _
      Optional ByVal CdContaAReceber as Integer = 0, _
      Optional ByVal CdOrigem as Byte = 0, _
      Optional ByVal CdPessoaUsuaria as Integer = 0, _
      Optional ByVal DtEmissaoInicial as Date = #0:00:00#, _
      Optional ByVal DtEmissaoFinal as Date = #0:00:00#, _
      Optional ByVal DtVencimentoInicial as Date = #0:00:00#, _
      Optional ByVal DtVencimentoFinal as Date = #0:00:00#, _
      Optional ByVal NoSituacaoPagamento as Byte = 0, _
      Optional ByVal NmPessoaSacado as String = "", _
      Optional ByVal NmFuncionario as String = "" _
      ) As DbDataReader
   ''' <summary>
   ''' The key order is receivable code first, then person, which differs from IContaAPagarDAL where
   ''' the person comes first.
   ''' </summary>
   Function _obter( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As DbDataReader

   Sub _incluir( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAReceberBO As ContaAReceberBO _
   )
   Sub _alterar( _
      ByRef BDados As BancoDeDados, _
      ByRef ContaAReceberBO As ContaAReceberBO _
   )
   Sub _excluir( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   )
   Function _existe( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Boolean
   Function _obterNoCheckSum( _
      ByRef BDados As BancoDeDados, _
      ByRef CdContaAReceber as Integer , _
      ByRef CdPessoaUsuaria as Integer _
   ) As Integer

   'Atualiza Vencimento de Contas a Receber que possuem o mesmo CdCliente. hashReferencia = 0 Atualiza. Caso haja preferencia por hashReferencia, não é atualizado
   Sub _concederPrazo(ByRef BDados As BancoDeDados, ByVal CdCliente As Integer, ByVal DtPrazo As Date)
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO as ContaAReceberBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAReceberBO as ContaAReceberBO) As Boolean
   ''' <summary>
   ''' Returns an open reader for one receivable, given by person and receivable code ByVal.
   ''' </summary>
   Function _quantidadeFaturamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria as Integer, ByVal CdContaAReceber as Integer) As DbDataReader
   ''' <summary>
   ''' Reports through an Integer rather than a Boolean, so callers must compare the returned number
   ''' themselves.
   ''' </summary>
   Function _existeRecebimentoParaContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria as Integer, ByVal CdContaAReceber as Integer) As Integer
   ''' <summary>
   ''' Selects by CdPessoa rather than by a receivable code, and returns a Decimal.
   ''' </summary>
   Function _consultarValorDasContasVencida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria as Integer, ByVal CdPessoa as Integer) As Decimal
End Interface
