Imports System.Text.RegularExpressions

Namespace Validador

    ''' <summary>
    ''' Validação da forma de um endereço de e-mail.
    ''' </summary>
    Public Class EMail

        ''' <summary>
        ''' Verdadeiro para um endereço na forma nome@dominio.sufixo, sem espaços e com um só @.
        ''' </summary>
        Public Shared Function Validar(ByVal DsEMail As String) As Boolean
            If String.IsNullOrWhiteSpace(DsEMail) Then Return False
            Return Regex.IsMatch(DsEMail.Trim(), "^[^@\s]+@[^@\s]+\.[^@\s]+$")
        End Function

    End Class

End Namespace
