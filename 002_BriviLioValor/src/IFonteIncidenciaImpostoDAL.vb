''' <summary>
''' Declares the data access for tax incidence sources, keyed by CdFonteIncidenciaImposto, with
''' lookup, CRUD, existence and a checksum-number read. Unlike most contracts in this group, it has
''' no PAF checksum members.
''' </summary>
Public Interface IFonteIncidenciaImpostoDAL
#Region "Declarações de Métodos."
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' Both integer filters default to Constantes.Inexistente rather than Constantes.CdInexistente.
  ''' NoPrioridade has no modifier, so it is passed ByVal.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFonteIncidenciaImposto As Integer = Constantes.Inexistente, Optional ByVal NmFonteIncidenciaImposto As String = Constantes.Vazio, Optional NoPrioridade As Integer = Constantes.Inexistente) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Integer) As Integer
#End Region
End Interface
