Partial Class ParametroProgramaFidelidadeAdministradoraDAL

#Region "CRUD"    
#End Region
End Class
