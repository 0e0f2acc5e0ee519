Partial Class ParametroProgramaFidelidadeDAL

#Region "CRUD"    
#End Region
End Class
