' Declares the data-access contract for MapeamentoIdentificacaoRFIDAutomacao records, addressed by
' CdAutomacaoBomba, CdPessoaUsuaria and the string DsIdentificadorCartao. Besides the usual read,
' write, existence and checksum members, it adds calls that check a card on an automation and
' clear NoPosicaoRegistro. Unlike most sibling contracts, it has no PAF checksum members.
Imports System.Data.Common

Public Interface IMapeamentoIdentificacaoRFIDAutomacaoDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' Numeric filters default to 0 and the card string to empty.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAutomacaoBomba As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DsIdentificadorCartao As String = "") As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As Integer

  ''' <summary>
  ''' Takes the three key values ByVal, so it cannot alter the caller's variables, and it returns an
  ''' Int32 rather than a Boolean.
  ''' </summary>
  Function _verificarSeIdentificacaoEstaSalvaNaAutomacao(ByRef BDados As BancoDeDados, ByVal CdAutomacaoBomba As Int32, ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificadorCartao As String) As Int32
  ''' <summary>
  ''' Takes only the handle and no key, unlike the single-record form below, which takes the same
  ''' three values as the key.
  ''' </summary>
  Sub _limparTodasNoPosicaoRegistroNoMapeamento(ByRef BDados As BancoDeDados)
  Sub _limparNoPosicaoRegistroNoMapeamento(ByRef BDados As BancoDeDados, ByVal CdAutomacaoBomba As Int32, ByVal CdPessoaUsuaria As Int32, ByVal DsIdentificadorCartao As String)

End Interface
