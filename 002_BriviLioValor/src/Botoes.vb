Partial Public Module Botoes


#Region "NOVO"
 
#End Region

#Region "ALTERAR"
 
#End Region

#Region "EXCLUIR"
 
#End Region

#Region "OUTROS"

#End Region

End Module
