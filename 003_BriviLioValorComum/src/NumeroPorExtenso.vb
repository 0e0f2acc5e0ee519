''' <summary>
''' Valor em reais escrito por extenso, como no preenchimento de cheques
''' (ex.: 1234.56 dá "um mil duzentos e trinta e quatro reais e cinquenta e seis centavos").
''' </summary>
Public Class NumeroPorExtenso

    Private Shared ReadOnly _unidades As String() = {"zero", "um", "dois", "três", "quatro", "cinco", "seis", "sete", "oito", "nove",
        "dez", "onze", "doze", "treze", "quatorze", "quinze", "dezesseis", "dezessete", "dezoito", "dezenove"}
    Private Shared ReadOnly _dezenas As String() = {"", "", "vinte", "trinta", "quarenta", "cinquenta", "sessenta", "setenta", "oitenta", "noventa"}
    Private Shared ReadOnly _centenas As String() = {"", "cento", "duzentos", "trezentos", "quatrocentos", "quinhentos", "seiscentos", "setecentos", "oitocentos", "novecentos"}

    ''' <summary>
    ''' O valor arredondado a centavos; o sinal é ignorado. Zero dá "zero reais".
    ''' </summary>
    Public Shared Function EscreverNumero(ByVal Valor As Decimal) As String
        ' Rounding comes before the split so that, e.g., 2.999 becomes 3.00 and is written as 3
        ' reais with no centavos, not as 2 reais and 100 centavos.
        Valor = Math.Round(Math.Abs(Valor), 2)
        Dim Reais As Long = CLng(Math.Truncate(Valor))
        ' After the rounding the fraction has at most two decimals, so this is a whole number from
        ' 0 to 99; e.g. 1234.56 gives 1234 reais and 56 centavos.
        Dim Centavos As Integer = CInt((Valor - Reais) * 100)
        Dim Partes As New List(Of String)
        ' The reais part is also written when there are no centavos, so 0 gives "zero reais",
        ' while 0.50 gives only "cinquenta centavos".
        If Reais > 0 OrElse Centavos = 0 Then
            ' Exact millions take "de reais": 2000000 gives "dois milhões de reais", but 2500000
            ' gives "dois milhões quinhentos mil reais".
            Partes.Add(_escreverInteiro(Reais) & If(Reais = 1, " real", If(Reais >= 1000000 AndAlso Reais Mod 1000000 = 0, " de reais", " reais")))
        End If
        If Centavos > 0 Then
            Partes.Add(_escreverInteiro(Centavos) & If(Centavos = 1, " centavo", " centavos"))
        End If
        ' With both parts present, 1.01 gives "um real e um centavo".
        Return String.Join(" e ", Partes)
    End Function

    Private Shared Function _escreverInteiro(ByVal Numero As Long) As String
        If Numero = 0 Then Return _unidades(0)
        ' Indice selects the scale word for each three-digit group, counted from the right, so
        ' these arrays cover values below 10^15.
        Dim Grupos As String() = {"", "mil", "milhão", "bilhão", "trilhão"}
        Dim Plurais As String() = {"", "mil", "milhões", "bilhões", "trilhões"}
        Dim Partes As New List(Of String)
        Dim Indice As Integer = 0
        While Numero > 0
            Dim Grupo As Integer = CInt(Numero Mod 1000)
            ' Empty groups are skipped, so 1000005 gives "um milhão cinco" with no "mil".
            If Grupo > 0 Then
                Dim Texto As String = _escreverCentena(Grupo)
                ' A group equal to 1 takes the singular, e.g. 1000 gives "um mil" and 1000000
                ' gives "um milhão".
                If Indice > 0 Then Texto &= " " & If(Grupo = 1, Grupos(Indice), Plurais(Indice))
                ' Groups are produced from lowest to highest, so each one goes in front.
                Partes.Insert(0, Texto)
            End If
            Numero \= 1000
            Indice += 1
        End While
        Return String.Join(" ", Partes)
    End Function

    Private Shared Function _escreverCentena(ByVal Numero As Integer) As String
        ' Only an exact 100 is "cem"; 101 goes on to give "cento e um".
        If Numero = 100 Then Return "cem"
        Dim Partes As New List(Of String)
        If Numero >= 100 Then Partes.Add(_centenas(Numero \ 100))
        Dim Resto As Integer = Numero Mod 100
        ' From 20 up, the tens and the units are separate words: 234 gives "duzentos", "trinta"
        ' and "quatro", joined as "duzentos e trinta e quatro".
        If Resto >= 20 Then
            Partes.Add(_dezenas(Resto \ 10))
            If Resto Mod 10 > 0 Then Partes.Add(_unidades(Resto Mod 10))
        ElseIf Resto > 0 Then
            Partes.Add(_unidades(Resto))
        End If
        Return String.Join(" e ", Partes)
    End Function

End Class
