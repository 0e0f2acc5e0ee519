''' <summary>
''' Identifies a receipt by the user's person code and its receipt number.
''' </summary>
Public Class RecebimentoCaixaVO

    Public Property CdPessoaUsuaria As Integer
    Public Property NoRecebimento As Integer

End Class
