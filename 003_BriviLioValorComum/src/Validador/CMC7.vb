Namespace Validador

    ''' <summary>
    ''' Validação da linha CMC7 de um cheque pelos seus três dígitos verificadores (módulo 10).
    ''' </summary>
    Public Class CMC7

        ''' <summary>
        ''' Aceita a linha com ou sem os separadores ("&lt;34100010&lt;0180012345&gt;000012345678:" ou
        ''' só os 30 dígitos). Os grupos são: banco, agência e DV2 (8); compensação, número do cheque
        ''' e tipificação (10); DV1, conta e DV3 (12). DV1 confere banco e agência, DV2 o segundo
        ''' grupo e DV3 a conta. Falso quando não restam 30 dígitos ou um dígito não confere.
        ''' </summary>
        Public Shared Function ValidarCMC7(ByVal DsCmc7 As String) As Boolean
            Dim Digitos As String = Conversor.ParaString.RetirarCaracteresNaoNumericos(DsCmc7)
            If Digitos.Length <> 30 Then Return False
            Dim Grupo1 As String = Digitos.Substring(0, 8)
            Dim Grupo2 As String = Digitos.Substring(8, 10)
            Dim Grupo3 As String = Digitos.Substring(18, 12)
            If _modulo10(Grupo1.Substring(0, 7)) <> AscW(Grupo3(0)) - 48 Then Return False
            If _modulo10(Grupo2) <> AscW(Grupo1(7)) - 48 Then Return False
            If _modulo10(Grupo3.Substring(1, 10)) <> AscW(Grupo3(11)) - 48 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Pesos 2 e 1 alternados da direita para a esquerda, somando os algarismos de cada produto.
        ''' </summary>
        Private Shared Function _modulo10(ByVal Digitos As String) As Integer
            Dim Soma As Integer = 0
            Dim Peso As Integer = 2
            For i As Integer = Digitos.Length - 1 To 0 Step -1
                Dim Produto As Integer = (AscW(Digitos(i)) - 48) * Peso
                Soma += Produto \ 10 + Produto Mod 10
                Peso = If(Peso = 2, 1, 2)
            Next
            Dim Resto As Integer = Soma Mod 10
            Return If(Resto = 0, 0, 10 - Resto)
        End Function

    End Class

End Namespace
