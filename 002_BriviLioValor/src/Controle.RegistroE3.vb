Public Partial Class Controle

#Region " Salvar e Excluir "

#End Region

End Class
