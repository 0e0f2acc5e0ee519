''' <summary>
''' Check-digit routines that read digits from the right-hand end of the code. A character that Val
''' cannot read as a number counts as zero.
''' </summary>
Public Class DigitoVerificador

    ''' <summary>
    ''' MÓDULO 10
    ''' Responsável em gerar o dígito verificador
    ''' </summary>
    ''' <param name="Codigo">Código a qual será calculado o dígito verificador</param>
    ''' <returns>Um inteiro que poderá ser um número entre 0 e 9</returns>
    Public Shared Function Modulo10(ByVal Codigo As String) As Integer

        Dim intIndice As Long
        Dim intIndice2 As Long
        Dim bytPeso As Byte = 1
        Dim strProduto As String
        Dim lngSoma As Long = 0
        Dim lngTamanho As Long = Len(Codigo)

        ' Weights alternate 1, 2, 1, … starting at the rightmost digit. For "12": 2×1=2, then
        ' 1×2=2, so the sum is 4 and the digit is 10−4=6.
        For intIndice = lngTamanho To 1 Step -1
            ' The product is turned into text so its digits are added one by one. With weight 2, a
            ' 7 gives 14, which adds 1+4=5.
            strProduto = Format(Val(Mid$(Codigo, intIndice, 1)) * bytPeso, "")
            Dim lngTamanho_Iterna As Long = Len(strProduto)
            For intIndice2 = 1 To lngTamanho_Iterna
                lngSoma = lngSoma + Val(Mid$(strProduto, intIndice2, 1))
            Next
            If bytPeso = 1 Then
                bytPeso = 2
            Else
                bytPeso = 1
            End If
        Next
        ' An empty code leaves the sum at 0 and gives 0.
        If lngSoma Mod 10 = 0 Then
            Modulo10 = 0
        Else
            Modulo10 = 10 - (lngSoma Mod 10)
        End If

    End Function

    ''' <summary>
    ''' Verifica um código 
    ''' </summary>
    ''' <param name="Codigo">Código a ser verificado</param>
    ''' <returns>Um número inteiro que poderá ser de 0 até 9</returns>
    Public Shared Function Modulo11(ByVal Codigo As String) As Integer

        Dim intIndice As Long
        Dim bytPeso As Byte = 2
        Dim lngSoma As Long = 0
        Dim lngTamanho As Long = Len(Codigo)

        ' Weights run 2 to 9 from the right, then go back to 2. For "123": 3×2 + 2×3 + 1×4 = 16.
        For intIndice = lngTamanho To 1 Step -1
            lngSoma = lngSoma + (Val(Mid$(Codigo, intIndice, 1)) * bytPeso)
            bytPeso = bytPeso + 1
            If bytPeso > 9 Then bytPeso = 2
        Next
        
        ' Remainders 0 and 1 both give 0. Otherwise 11 minus the remainder, so 16 mod 11 = 5 gives
        ' 6.
        If (lngSoma Mod 11) > 1 Then
            Modulo11 = 11 - (lngSoma Mod 11)
        Else
            Modulo11 = 0
        End If

    End Function

End Class
