' Declares data access for HistoricoChequeTroco rows keyed by CdPessoaUsuaria, NoLanCcBancaria and
' NoSequenciaHistoricoChequeTroco together, and the read, delete, existence and checksum-number
' members take all three. Unlike most of the other interfaces here, the identifier lookup also
' takes CdPessoaUsuaria, passed ByVal.
Option Explicit On
Option Strict On

Public Interface IHistoricoChequeTrocoDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Integer
  ''' <summary>
  ''' Every filter is optional, and each one left out arrives as 0.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoSequenciaHistoricoChequeTroco As Integer = 0, Optional ByVal IdLancamento As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdConta As Integer = 0) As Common.DbDataReader
  ''' <summary>
  ''' When a call passes exactly the context and two Integers, Visual Basic prefers this overload
  ''' over the one above because it needs no defaults filled in. The optional-parameter overload is
  ''' reached by passing one of these Integers alone or any further filter.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoLanCcBancaria As Integer) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) As Boolean
End Interface
