Namespace Validador

    ''' <summary>
    ''' Validação do CNPJ pelos dois dígitos verificadores (módulo 11, pesos 2 a 9 da direita).
    ''' </summary>
    Public Class CNPJ

        ''' <summary>
        ''' Aceita o CNPJ com ou sem pontuação ("11.222.333/0001-81" ou "11222333000181"). Falso
        ''' quando não restam 14 dígitos, quando os 14 são iguais ou quando um dígito verificador
        ''' não confere.
        ''' </summary>
        Public Shared Function Validar(ByVal DsCnpj As String) As Boolean
            Dim Digitos As String = Conversor.ParaString.RetirarCaracteresNaoNumericos(DsCnpj)
            If Digitos.Length <> 14 OrElse Digitos.Distinct().Count() = 1 Then Return False
            For QtDigitos As Integer = 12 To 13
                Dim Soma As Integer = 0
                Dim Peso As Integer = 2
                For i As Integer = QtDigitos - 1 To 0 Step -1
                    Soma += (AscW(Digitos(i)) - 48) * Peso
                    Peso = If(Peso = 9, 2, Peso + 1)
                Next
                Dim Resto As Integer = Soma Mod 11
                Dim Digito As Integer = If(Resto < 2, 0, 11 - Resto)
                If Digito <> AscW(Digitos(QtDigitos)) - 48 Then Return False
            Next
            Return True
        End Function

    End Class

End Namespace
