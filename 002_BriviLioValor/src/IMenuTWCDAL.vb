' Declares the data-access contract for MenuTWC records, keyed by CdMenuTWC and CdPessoaUsuaria.
' Reads return a DbDataReader, writes take a MenuTWCBO, and there are no PAF checksum members.
Imports System.Data.Common

Public Interface IMenuTWCDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' The codes default to 0 and IcAtivo to -1.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMenuTWC As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal IcAtivo As Integer = -1) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MenuTWCBO As MenuTWCBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MenuTWCBO As MenuTWCBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Int32, ByRef CdPessoaUsuaria As Int32) As Integer

End Interface
