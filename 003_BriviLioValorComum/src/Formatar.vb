Imports System.ComponentModel

Public Class Formatar

    ''' <summary>
    ''' Código abaixo é responsável em formatar uma string conforme seu tamanho. Ex: Cpf ou Cnpj.  
    ''' </summary>
    Public Shared Function FormatarCpfCnpj(strCpfCnpj As String) As String

        ' Up to 11 characters is formatted as a CPF padded to 11; anything longer is formatted as
        ' a CNPJ padded to 14. A Nothing argument fails here on Length.
        If strCpfCnpj.Length <= 11 Then
            Dim mask As New MaskedTextProvider("000\.000\.000-00")
            mask.Set(ZerosEsquerda(strCpfCnpj, 11))
            Return mask.ToString()
        Else
            Dim mask As New MaskedTextProvider("00\.000\.000/0000-00")
            mask.Set(ZerosEsquerda(strCpfCnpj, 14))
            Return mask.ToString()
        End If

    End Function

    ''' <summary>
    ''' Retorna a string passada com zeros a esquerda até completar o tamanho indicado 
    ''' </summary>
    ''' <param name="strString">String que será preenchida com zeros a esquerda</param>
    ''' <param name="intTamanho">Tamanho total que deverá ficar a string</param>
    Public Shared Function ZerosEsquerda(ByVal strString As String, ByVal intTamanho As Integer) As String

        Dim strRetorno As String = ""

        ' When the string already has intTamanho characters or more, the loop does not run and the
        ' string comes back unchanged. ZerosEsquerda("123", 5) gives "00123".
        For i As Integer = 1 To intTamanho - strString.Length
            strRetorno = strRetorno & "0"
        Next

        Return strRetorno & strString

    End Function

End Class
