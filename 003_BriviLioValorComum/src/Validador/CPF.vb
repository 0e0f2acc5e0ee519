Namespace Validador

    ''' <summary>
    ''' Validação do CPF pelos dois dígitos verificadores (módulo 11).
    ''' </summary>
    Public Class CPF

        ''' <summary>
        ''' Aceita o CPF com ou sem pontuação ("123.456.789-09" ou "12345678909"). Falso quando não
        ''' restam 11 dígitos, quando os 11 são iguais ou quando um dígito verificador não confere.
        ''' </summary>
        Public Shared Function Validar(ByVal DsCpf As String) As Boolean
            Dim Digitos As String = Conversor.ParaString.RetirarCaracteresNaoNumericos(DsCpf)
            If Digitos.Length <> 11 OrElse Digitos.Distinct().Count() = 1 Then Return False
            For QtDigitos As Integer = 9 To 10
                Dim Soma As Integer = 0
                For i As Integer = 0 To QtDigitos - 1
                    Soma += (AscW(Digitos(i)) - 48) * (QtDigitos + 1 - i)
                Next
                Dim Resto As Integer = Soma Mod 11
                Dim Digito As Integer = If(Resto < 2, 0, 11 - Resto)
                If Digito <> AscW(Digitos(QtDigitos)) - 48 Then Return False
            Next
            Return True
        End Function

    End Class

End Namespace
