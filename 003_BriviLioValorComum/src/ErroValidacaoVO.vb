''' <summary>
''' Classe utilizada para carroneos à camada MOVEL.
''' </summary>
Public Class ErroValidacaoVO

    ''' <summary>
    ''' Flag que indica se houve erro durante alguma validação manual
    ''' </summary>
    Public IcHouveErro As Boolean

    ''' <summary>
    ''' Algum erro fatal que ocorra durante validação e não seja de uma regra de negócio.
    ''' </summary>
    Public DsErro As String

    ''' <summary>
    ''' Lista de erros de inconsistência de regras de negócio.
    ''' </summary>
    Public Erros As New List(Of InconsistenciaVO)

End Class
