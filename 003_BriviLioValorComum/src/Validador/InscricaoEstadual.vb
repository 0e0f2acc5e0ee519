' Validates a Brazilian state registration number for the state named in pUF by recomputing its
' check digits and comparing the result with what was typed. The input is first reduced to its
' digits and the letter P, and the state argument has its accents removed through
' ValidarCampo.RemoveAcentos. A Select Case then picks one branch per state, which may be given as
' a two-letter code, a numeric code or the full name. Each branch rebuilds the number from its
' leading digits plus freshly computed check digits and returns True only when that rebuilt string
' equals the filtered input. Unknown states, failed prefix checks and mismatches all fall through
' to False.
Namespace Validador
Public Class InscricaoEstadual
    ''' <summary>
    ''' The result is True only when the literal ISENTO is given or when the rebuilt string equals
    ''' vInscr character for character. Each branch pads or cuts the digits to that state's fixed
    ''' length before rebuilding, but vInscr itself is never padded. So an input with too few or too
    ''' many digits can never match: for Acre, ten digits give a nine-character vResult that differs
    ''' from the ten-character vInscr.
    ''' </summary>
    Public Shared Function ChecaInscrEstadual(ByVal pUF As String, ByVal pInscr As String) As Boolean
        Dim vDV1 As String
        Dim vDV2 As String
        Dim vCont As Integer
        Dim vNum As Integer
        Dim vPos As Integer
        Dim vSoma As Integer
        Dim vProduto As Integer
        Dim vDivisao As Integer
        Dim vBase As String
        Dim vResult As String = ""
        Dim vTemp As Integer
        Dim vBase3 As String
        Dim vResult3 As String = ""
        Dim vNumero As String = ""
        Dim vInscr As String
        Dim vUF As String

        ' This is checked on the raw argument before any filtering, so only text that is ISENTO
        ' once surrounding spaces are trimmed takes this shortcut.
        If Trim(pInscr) = "ISENTO" Then
            ChecaInscrEstadual = True
            Exit Function
        End If
        'desconsidera qualquer outro caracter
        'sé mantém numeros e o caracter P
        vNumero = ""
        ' Mask characters such as dots, dashes and slashes are dropped, so "12.345.678-9" and
        ' "123456789" compare the same. The lookup uses vbTextCompare, so a lowercase p is kept as
        ' well as P.
        For vCont = 1 To Len(Trim(pInscr))
            If InStr(1, "0123456789P", Mid(pInscr, vCont, 1), vbTextCompare) > 0 Then vNumero = vNumero & Mid(pInscr, vCont, 1)
        Next
        'desconsidera acentuacao
        vUF = ValidarCampo.RemoveAcentos(pUF)
        vInscr = vNumero
        ' Each branch appends zeros before taking a fixed-length Left, so every Mid call reads a
        ' real character even when the input is short. Val turns each single character into its
        ' digit value.
        Select Case vUF
            Case "AC", "1", "ACRE"
                ' Acre: nine digits, which must start with 01 and must not have 00 in positions
                ' three and four.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "01" And Mid(vBase, 3, 2) <> "00" Then
                    vSoma = 0
                    ' Weights run 9 down to 2 over the first eight digits. Example:
                    ' 0,1,0,0,4,8,2,3 gives 0+8+0+0+20+32+6+6 = 72, and 72 Mod 11 = 6, so the
                    ' check digit is 11 - 6 = 5.
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    ' A remainder of 0 or 1 gives check digit 0; any other gives 11 minus the
                    ' remainder, which is between 1 and 9. Str puts a leading space before a
                    ' positive number, and Right(..., 1) keeps just the digit.
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            ' Alagoas: nine digits starting with 24.
            Case "AL", "2", "ALAGOAS"
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "24" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    ' Here the sum is multiplied by 10 before the modulus, and the remainder
                    ' itself is the digit, with 10 mapped to 0. Example: 2,4,0,0,0,0,0,1 gives
                    ' 18+32+2 = 52, then 520 Mod 11 = 3, so the check digit is 3.
                    vSoma = vSoma * 10
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao = 10, "0", Str(vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "AM", "4", "AMAZONAS"
                ' Amazonas: nine digits, with no prefix check.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                ' A sum below 11 skips the modulus and uses 11 minus the sum directly. A sum of 1
                ' gives 10, whose last character is 0. A sum of 0 gives 11, whose last character
                ' is 1.
                If vSoma < 11 Then
                    vDV1 = Right(Str(11 - vSoma), 1)
                Else
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                End If
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "AP", "3", "AMAPA"
                ' Amapa: nine digits, which must start with 03.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                vPos = 0
                If Left(vBase, 2) = "03" Then
                    ' The first eight digits read as a number pick two values. The first is a
                    ' starting value added to the weighted sum. The second, vPos, is the digit
                    ' used when 11 minus the remainder comes out as 11. Numbers below 3000001 keep
                    ' the zeros set just above.
                    vTemp = Val(Left(vBase, 8))
                    If vTemp >= 3000001 And vTemp <= 3017000 Then
                        vSoma = 5
                        vPos = 0
                    ElseIf vTemp >= 3017001 And vTemp <= 3019022 Then
                        vSoma = 9
                        vPos = 1
                    ElseIf vTemp >= 3019023 Then
                        vSoma = 0
                        vPos = 0
                    End If
                    ' Example: 03000010 lies in the first range, so the sum starts at 5. The
                    ' weighted digits add 24+3 = 27, giving 32. Then 32 Mod 11 = 10, and 11 - 10 =
                    ' 1, so the check digit is 1.
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vProduto = 11 - vDivisao
                    ' A result of 10 becomes 0, and a result of 11 (remainder 0) becomes the
                    ' range-dependent vPos, so the digit is always a single character.
                    If vProduto = 10 Then
                        vProduto = 0
                    ElseIf vProduto = 11 Then
                        vProduto = vPos
                    End If
                    vDV1 = Right(Str(vProduto), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "BA", "5", "BAHIA"
                ' Bahia: eight digits, where the last check digit is computed first and the
                ' second-to-last is then computed over the base plus that digit.
                vBase = Left(Trim(vInscr) & "00000000", 8)
                ' A first digit of 0, 1, 2, 3, 4, 5 or 8 selects modulus 10; any other first digit
                ' selects modulus 11. Both paths use the same weights.
                If InStr(1, "0123458", Left(vBase, 1), vbTextCompare) > 0 Then
                    vSoma = 0
                    ' The second check digit is computed first, with weights 7 down to 2 over the
                    ' first six digits. Example: 1,2,3,4,5,6 gives 77, and 77 Mod 10 = 7, so the
                    ' digit is 10 - 7 = 3.
                    For vCont = 1 To 6
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (8 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 10
                    vDV2 = Right(IIf(vDivisao = 0, "0", Str(10 - vDivisao)), 1)
                    vResult = Left(vBase, 6) & vDV2
                    vSoma = 0
                    ' The first check digit weighs the six base digits plus the digit just
                    ' computed, using weights 8 down to 2. Continuing the example, 1,2,3,4,5,6,3
                    ' gives 104, and 104 Mod 10 = 4, so the digit is 6 and the full number is
                    ' 12345663.
                    For vCont = 1 To 7
                        vNum = Val(Mid(vResult, vCont, 1))
                        vProduto = vNum * (9 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 10
                    vDV1 = Right(IIf(vDivisao = 0, "0", Str(10 - vDivisao)), 1)
                Else
                    vSoma = 0
                    For vCont = 1 To 6
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (8 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV2 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 6) & vDV2
                    vSoma = 0
                    For vCont = 1 To 7
                        vNum = Val(Mid(vResult, vCont, 1))
                        vProduto = vNum * (9 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                End If
                ' The order of the digits is the reverse of the order in which they were computed:
                ' vDV1 sits in position seven and vDV2 in position eight.
                vResult = Left(vBase, 6) & vDV1 & vDV2
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "CE", "6", "CEARA"
                ' Ceara: nine digits with weights 9 down to 2. Any value of 11 minus the remainder
                ' above 9, which means 10 or 11, becomes 0.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vProduto = 11 - vDivisao
                If vProduto > 9 Then vProduto = 0
                vDV1 = Right(Str(vProduto), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "DF", "7", "DISTRITO FEDERAL"
                ' Distrito Federal: thirteen digits, which must start with 073 and end in two
                ' check digits.
                vBase = Left(Trim(vInscr) & "0000000000000", 13)
                If Left(vBase, 3) = "073" Then
                    vSoma = 0
                    vPos = 2
                    ' Weights cycle 2 through 9 from the rightmost digit leftward and then restart
                    ' at 2, so over eleven digits the leftmost three get 4, 3 and 2.
                    For vCont = 11 To 1 Step -1
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos > 9 Then vPos = 2
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 11) & vDV1
                    vSoma = 0
                    vPos = 2
                    ' The second digit weighs twelve digits and reads the twelfth from the input,
                    ' not from vResult. The final comparison can only succeed when that input
                    ' digit equals vDV1.
                    For vCont = 12 To 1 Step -1
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos > 9 Then vPos = 2
                    Next
                    vDivisao = vSoma Mod 11
                    vDV2 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = vResult & vDV2
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "ES", "8", "ESPIRITO SANTO"
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "GO", "10", "GOIAS"
                ' Goias: nine digits, and the first two must be one of 10, 11 or 15. The prefix is
                ' located inside the comma-separated list.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If InStr(1, "10,11,15", Left(vBase, 2), vbTextCompare) > 0 Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    ' A remainder of 0 gives 0. A remainder of 1 gives 1 only when the first eight
                    ' digits, read as a number, fall between 10103105 and 10119997, and 0
                    ' otherwise. Any other remainder gives 11 minus it.
                    If vDivisao = 0 Then
                        vDV1 = "0"
                    ElseIf vDivisao = 1 Then
                        vTemp = Val(Left(vBase, 8))
                        vDV1 = Right(IIf(vTemp >= 10103105 And vTemp <= 10119997, "1", "0"), 1)
                    Else
                        vDV1 = Right(Str(11 - vDivisao), 1)
                    End If
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "MA", "11", "MARANHAO"
                ' Maranhao: nine digits starting with 12, using the common rule of weights 9 down
                ' to 2 with remainders 0 and 1 giving 0.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "12" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "MT", "12", "MATO GROSSO"
                ' Mato Grosso: eleven digits, with the check digit computed from the first ten.
                ' Weights cycle 2 through 9 from the right.
                vBase3 = Left(Trim(vInscr) & "0000000000", 10)
                vSoma = 0
                vPos = 2
                For vCont = 10 To 1 Step -1
                    vNum = Val(Mid(vBase3, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    If vPos > 9 Then vPos = 2
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase3, 10) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "MS", "13", "MATO GROSSO DO SUL"
                ' Mato Grosso do Sul: nine digits starting with 28, using the same rule as
                ' Maranhao.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "28" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "MG", "14", "MINAS GERAIS"
                ' Minas Gerais: thirteen digits with two check digits.
                vBase = Left(Trim(vInscr) & "0000000000000", 13)
                ' A zero is inserted after the third digit, so the first eleven digits become a
                ' twelve-character string for the first check digit.
                vBase3 = Left(vBase, 3) & "0" & Mid(vBase, 4, 8)
                vPos = 2
                ' vSoma is still at its declared zero here, because only this branch runs in the
                ' call. vPos toggles before use, so the weights go 1, 2, 1, 2 starting from the
                ' left.
                For vCont = 1 To 12
                    vNum = Val(Mid(vBase3, vCont, 1))
                    vPos = IIf(vPos = 2, 1, 2)
                    vProduto = vNum * vPos
                    ' A two-digit product is replaced by the sum of its digits, so 8 × 2 = 16
                    ' counts as 1 + 6 = 7.
                    If vProduto > 9 Then
                        vResult3 = Format(vProduto, "00")
                        vProduto = Val(Left(vResult3, 1)) + Val(Right(vResult3, 1))
                    End If
                    vSoma = vSoma + vProduto
                Next
                vTemp = vSoma
                ' This counts upward to the next multiple of ten, and the distance becomes the
                ' first check digit. For example, a sum of 47 reaches 50, giving digit 3, while a
                ' sum of 50 gives 0.
                Do While Right(Format(vTemp, "000"), 1) <> "0"
                    vTemp = vTemp + 1
                Loop
                vDV1 = Right(Format(vTemp - vSoma, "00"), 1)
                vResult = Left(vBase, 11) & vDV1
                vSoma = 0
                vPos = 2
                ' The second digit weighs the eleven base digits plus the first check digit, with
                ' weights 2 through 11 from the right that then restart at 2. The leftmost three
                ' digits therefore get 3, 2 and 11.
                For vCont = 12 To 1 Step -1
                    vNum = Val(Mid(vResult, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    If vPos > 11 Then vPos = 2
                Next
                vDivisao = vSoma Mod 11
                vDV2 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = vResult & vDV2
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "PA", "15", "PARA"
                ' Para: nine digits starting with 15, using the common rule.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "15" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "PB", "16", "PARAIBA"
                ' Paraiba: same rule as Ceara, with results of 10 or 11 becoming 0.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vProduto = 11 - vDivisao
                If vProduto > 9 Then vProduto = 0
                vDV1 = Right(Str(vProduto), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "PE", "18", "PERNAMBUCO"
                ' Pernambuco: fourteen digits, with the check digit computed from the first
                ' thirteen.
                vBase = Left(Trim(vInscr) & "00000000000000", 14)
                vSoma = 0
                vPos = 2
                For vCont = 13 To 1 Step -1
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    ' The weight wraps from 9 to 1, not 2, so the thirteen digits from the right
                    ' get 2, 3, 4, 5, 6, 7, 8, 9, 1, 2, 3, 4, 5.
                    If vPos > 9 Then vPos = 1
                Next
                vDivisao = vSoma Mod 11
                vProduto = 11 - vDivisao
                ' A value of 10 becomes 0 and 11 becomes 1, unlike Ceara, where both become 0.
                If vProduto > 9 Then vProduto = vProduto - 10
                vDV1 = Right(Str(vProduto), 1)
                vResult = Left(vBase, 13) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "PI", "19", "PIAUI"
                ' Piaui: nine digits, using the common rule with no prefix check.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "PR", "17", "PARANA"
                ' Parana: ten digits with two check digits. Weights cycle 2 through 7 from the
                ' right.
                vBase = Left(Trim(vInscr) & "0000000000", 10)
                vSoma = 0
                vPos = 2
                For vCont = 8 To 1 Step -1
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    If vPos > 7 Then vPos = 2
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase, 8) & vDV1
                vSoma = 0
                vPos = 2
                ' The second digit weighs nine digits: the eight base digits plus the first check
                ' digit.
                For vCont = 9 To 1 Step -1
                    vNum = Val(Mid(vResult, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    If vPos > 7 Then vPos = 2
                Next
                vDivisao = vSoma Mod 11
                vDV2 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = vResult & vDV2
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "RJ", "20", "RIO DE JANEIRO"
                ' Rio de Janeiro: eight digits. Over seven digits from the right, the weights come
                ' out as 2, 3, 4, 5, 6, 7, 2.
                vBase = Left(Trim(vInscr) & "00000000", 8)
                vSoma = 0
                vPos = 2
                For vCont = 7 To 1 Step -1
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * vPos
                    vSoma = vSoma + vProduto
                    vPos = vPos + 1
                    If vPos > 7 Then vPos = 2
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase, 7) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "RN", "21", "RIO GRANDE DO NORTE"
                ' Rio Grande do Norte: nine digits starting with 20. The sum is multiplied by 10
                ' as in Alagoas, and a remainder of 10 becomes 0.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "20" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vSoma = vSoma * 10
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao > 9, "0", Str(vDivisao)), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "RO", "23", "RONDONIA"
                ' Rondonia: nine digits, but only positions four through eight are weighted, with
                ' weights 6 down to 2. The first three digits are copied through unchecked.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vBase3 = Mid(vBase, 4, 5)
                vSoma = 0
                For vCont = 1 To 5
                    vNum = Val(Mid(vBase3, vCont, 1))
                    vProduto = vNum * (7 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vProduto = 11 - vDivisao
                ' A value of 10 becomes 0 and 11 becomes 1.
                If vProduto > 9 Then vProduto = vProduto - 10
                vDV1 = Right(Str(vProduto), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "RR", "9", "RORAIMA"
                ' Roraima: nine digits starting with 24.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                If Left(vBase, 2) = "24" Then
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        ' Weights rise from 1 to 8 left to right, and the check digit is the
                        ' remainder modulo 9 itself. Example: 2,4,0,0,0,0,0,1 gives 2+8+8 = 18,
                        ' and 18 Mod 9 = 0, so the check digit is 0.
                        vProduto = vNum * vCont
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 9
                    vDV1 = Right(Str(vDivisao), 1)
                    vResult = Left(vBase, 8) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "RS", "22", "RIO GRANDE DO SUL"
                ' Rio Grande do Sul: ten digits. The first three, read as a number, must be
                ' between 1 and 467.
                vBase = Left(Trim(vInscr) & "0000000000", 10)
                vTemp = Val(Left(vBase, 3))
                If vTemp > 0 And vTemp < 468 Then
                    vSoma = 0
                    vPos = 2
                    ' Over nine digits from the right, the weights are 2 through 9 and then 2
                    ' again for the leftmost digit.
                    For vCont = 9 To 1 Step -1
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos > 9 Then vPos = 2
                    Next
                    vDivisao = vSoma Mod 11
                    vProduto = 11 - vDivisao
                    If vProduto > 9 Then vProduto = 0
                    vDV1 = Right(Str(vProduto), 1)
                    vResult = Left(vBase, 9) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            Case "SC", "25", "SANTA CATARINA"
                ' Santa Catarina: nine digits, using the common rule.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "SE", "27", "SERGIPE"
                ' Sergipe: same rule as Ceara and Paraiba.
                vBase = Left(Trim(vInscr) & "000000000", 9)
                vSoma = 0
                For vCont = 1 To 8
                    vNum = Val(Mid(vBase, vCont, 1))
                    vProduto = vNum * (10 - vCont)
                    vSoma = vSoma + vProduto
                Next
                vDivisao = vSoma Mod 11
                vProduto = 11 - vDivisao
                If vProduto > 9 Then vProduto = 0
                vDV1 = Right(Str(vProduto), 1)
                vResult = Left(vBase, 8) & vDV1
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "SP", "26", "SAO PAULO"
                ' Sao Paulo has two layouts. One starts with P followed by twelve digits and one
                ' check digit; the other is twelve digits with check digits in positions nine and
                ' twelve.
                If Left(vInscr, 1) = "P" Then
                    vBase = Left(Trim(vInscr) & "0000000000000", 13)
                    vBase3 = Mid(vBase, 2, 8)
                    vSoma = 0
                    vPos = 1
                    ' Weights run 1, 3, 4, 5, 6, 7, 8, 10 over the eight digits after the P,
                    ' skipping 2 and 9.
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase3, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos = 2 Then vPos = 3
                        If vPos = 9 Then vPos = 10
                    Next
                    vDivisao = vSoma Mod 11
                    ' The remainder itself is the check digit, and a remainder of 10 becomes 0
                    ' because Right keeps only the last character of "10".
                    vDV1 = Right(Str(vDivisao), 1)
                    ' The layout is P plus eight digits, then the check digit in position ten,
                    ' then three more digits that are copied through unchecked.
                    vResult = Left(vBase, 9) & vDV1 & Mid(vBase, 11, 3)
                Else
                    ' The first check digit uses the first eight digits with the same skipping
                    ' weights as the P layout. Positions ten and eleven are copied after it.
                    vBase = Left(Trim(vInscr) & "000000000000", 12)
                    vSoma = 0
                    vPos = 1
                    For vCont = 1 To 8
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos = 2 Then vPos = 3
                        If vPos = 9 Then vPos = 10
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(Str(vDivisao), 1)
                    vResult = Left(vBase, 8) & vDV1 & Mid(vBase, 10, 2)
                    vSoma = 0
                    vPos = 2
                    ' The second digit covers positions 1 to 11, including the first check digit.
                    ' Weights go 2 through 10 from the right, so the leftmost two digits get 2 and
                    ' 3.
                    For vCont = 11 To 1 Step -1
                        vNum = Val(Mid(vBase, vCont, 1))
                        vProduto = vNum * vPos
                        vSoma = vSoma + vProduto
                        vPos = vPos + 1
                        If vPos > 10 Then vPos = 2
                    Next
                    vDivisao = vSoma Mod 11
                    vDV2 = Right(Str(vDivisao), 1)
                    vResult = vResult & vDV2
                End If
                If vResult = vInscr Then
                    ChecaInscrEstadual = True
                    Exit Function
                End If
            Case "TO", "24", "TOCANTINS"
                ' Tocantins: eleven digits, where positions three and four must be 01, 02, 03 or
                ' 99.
                vBase = Left(Trim(vInscr) & "00000000000", 11)
                If InStr(1, "01,02,03,99", Mid(vBase, 3, 2), vbTextCompare) > 0 Then
                    ' Positions three and four are left out of the weighted digits: digits one and
                    ' two plus digits five through ten form the eight digits weighted 9 down to 2.
                    vResult = Left(vBase, 2) & Mid(vBase, 5, 6)
                    vSoma = 0
                    For vCont = 1 To 8
                        vNum = Val(Mid(vResult, vCont, 1))
                        vProduto = vNum * (10 - vCont)
                        vSoma = vSoma + vProduto
                    Next
                    vDivisao = vSoma Mod 11
                    vDV1 = Right(IIf(vDivisao < 2, "0", Str(11 - vDivisao)), 1)
                    ' The rebuilt number keeps all of the first ten digits, including the skipped
                    ' pair, and appends the check digit.
                    vResult = Left(vBase, 10) & vDV1
                    If vResult = vInscr Then
                        ChecaInscrEstadual = True
                        Exit Function
                    End If
                End If
            ' A state that matches no branch gets no validation and ends in False.
            Case Else
        End Select
        ' This is reached by every failed prefix check, every rebuilt-number mismatch and every
        ' unknown state.
        ChecaInscrEstadual = False
    End Function

End Class
End Namespace
