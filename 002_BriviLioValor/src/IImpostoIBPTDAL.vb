' Declares data access for ImpostoIBPT rows keyed by four Integers: CdNCM, CdUF, NoEx and NoTipo,
' which the read, delete, existence and checksum-number members take in that order. Besides CRUD
' and PAF checksums, it adds two bulk members that take only the context: one named for removing
' all ImpostoIBPT records and one for zeroing the IBPT diesel table.
Option Explicit On
Option Strict On

Public Interface IImpostoIBPTDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' NoTipo defaults to -1 while the other filters default to 0, so passing NoTipo as 0 is a
  ''' different call from leaving it out.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCM As Integer = 0, Optional ByVal CdUF As Integer = 0,
                      Optional ByVal NoEx As Integer = 0, Optional ByVal NoTipo As Integer = -1) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoIBPTBO As ImpostoIBPTBO) As Boolean


  Sub _apagarTodosRegistroImpostoIBPT(ByRef BDados As BancoDeDados)
  Sub _zerarTabelaIBPTDiesel(ByRef BDados As BancoDeDados)
End Interface
