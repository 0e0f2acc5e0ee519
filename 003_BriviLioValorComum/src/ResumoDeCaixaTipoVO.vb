''' <summary>
''' Describes one row of a cash summary. It has four text labels, a group and an item that each have
''' a code and a name, and three decimal values.
''' </summary>
Public Class ResumoDeCaixaTipoVO
    Public Property Label1 As String
    Public Property Label2 As String
    Public Property Label3 As String
    Public Property Label4 As String
    Public Property CdGrupo As Integer
    Public Property NmGrupo As String
    Public Property CdItem As Integer
    Public Property NmItem As String
    Public Property Valor1 As Decimal
    Public Property Valor2 As Decimal
    Public Property Valor3 As Decimal
End Class
