''' <summary>
''' Plain data holder with two auto-implemented string properties and no behaviour or validation.
''' </summary>
Public Class Registro0500CofinsVO
    Public Property DsIdentificacaoContaContabil As String
    Public Property NmContaContabil As String
End Class
