' Declares data access for IdentificacaoDoCliente entries keyed by the triple of CdCliente,
' CdPessoaUsuaria and the String IdCampoExtraCF. The read, delete, existence and checksum-number
' members take the whole triple, while the query treats each part as an optional filter.
' Maintenance and PAF record checksums take an IdentificacaoDoClienteBO.
Option Explicit On
Option Strict On

Public Interface IIdentificacaoDoClienteDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Omitted filters arrive as 0 for the two codes and as an empty string for IdCampoExtraCF.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional ByVal IdCampoExtraCF As String = "") As Common.DbDataReader

  ''' <summary>
  ''' The String key is ByRef too, so an implementation may replace the caller's reference.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdCampoExtraCF As String) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) As Boolean
End Interface
