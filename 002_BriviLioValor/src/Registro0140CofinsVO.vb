''' <summary>
''' Plain data holder with five string properties and an integer CdPessoaUsuaria, with no logic or
''' validation.
''' </summary>
Public Class Registro0140CofinsVO
    Public Property NmPessoa As String
    Public Property CdCgcCpf As String
    Public Property DsSiglaUF As String
    Public Property CdIEstRg As String
    Public Property CdCidadeIBGE As String
    Public Property CdPessoaUsuaria As Integer
End Class
