''' <summary>
''' Pairs an attribute name with a message; ErroValidacaoVO.Erros collects these, built through the
''' only constructor.
''' </summary>
Public Class InconsistenciaVO

    Public NmAtributo As String
    Public DsInconsistencia As String

    Public Sub New(atributo As String, inconsistencia As String)
        NmAtributo = atributo
        DsInconsistencia = inconsistencia
    End Sub

End Class
