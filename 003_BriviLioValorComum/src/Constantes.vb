''' <summary>
''' Default values that mean "not informed" in the optional filters of the DAL contracts.
''' </summary>
Public Class Constantes
    Public Const CdInexistente As Integer = 0
    Public Const Inexistente As Integer = 0
    Public Const CdEmpresaInexistente As Integer = 0
    Public Const NoCampoNaoPreenchido As Integer = 0
    Public Const Vazio As String = ""
    Public Const DtInicialInexistente As Date = Nothing
    Public Const vazio_Zero As Integer = 0
    Public Const vazio_Zero_Decimal As Decimal = 0D
End Class
