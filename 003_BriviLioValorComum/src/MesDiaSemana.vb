''' <summary>
''' Maps integers to upper-case Portuguese words: 1 to 31 become number names for days of the month,
''' and 1 to 7 become weekday names with Sunday as 1. Out-of-range input shows a modal message box
''' and then returns an empty string, so both functions need an interactive session. Callers cannot
''' tell an error from a result except by checking for the empty string.
''' </summary>
Public Class MesDiaSemana

    ''' <summary>
    ''' Obter nome corresndetente do número
    ''' </summary>
    Public Shared Function ObterNomeDoNumero(ByVal NoNumero As Integer) As String
        ' This empty default is what any value outside 1 to 31 returns.
        Dim NomeNumero As String = String.Empty

        Select Case NoNumero
            Case 1
                NomeNumero = "UM"
            Case 2
                NomeNumero = "DOIS"
            Case 3
                NomeNumero = "TRÊS"
            Case 4
                NomeNumero = "QUATRO"
            Case 5
                NomeNumero = "CINCO"
            Case 6
                NomeNumero = "SEIS"
            Case 7
                NomeNumero = "SETE"
            Case 8
                NomeNumero = "OITO"
            Case 9
                NomeNumero = "NOVE"
            Case 10
                NomeNumero = "DEZ"
            Case 11
                NomeNumero = "ONZE"
            Case 12
                NomeNumero = "DOZE"
            Case 13
                NomeNumero = "TREZE"
            Case 14
                NomeNumero = "QUATORZE"
            Case 15
                NomeNumero = "QUINZE"
            Case 16
                NomeNumero = "DEZESSEIS"
            Case 17
                NomeNumero = "DEZESSETE"
            Case 18
                NomeNumero = "DEZOITO"
            Case 19
                NomeNumero = "DEZENOVE"
            Case 20
                NomeNumero = "VINTE"
            Case 21
                NomeNumero = "VINTE E UM"
            Case 22
                NomeNumero = "VINTE E DOIS"
            Case 23
                NomeNumero = "VINTE E TRÊS"
            Case 24
                NomeNumero = "VINTE E QUATRO"
            Case 25
                NomeNumero = "VINTE E CINCO"
            Case 26
                NomeNumero = "VINTE E SEIS"
            Case 27
                NomeNumero = "VINTE E SETE"
            Case 28
                NomeNumero = "VINTE E OITO"
            Case 29
                NomeNumero = "VINTE E NOVE"
            Case 30
                NomeNumero = "TRINTA"
            Case 31
                NomeNumero = "TRINTA E UM"
            Case Else
                ' MsgBox blocks until the user dismisses it, and only then does the function
                ' return the empty default.
                MsgBox("Dia do mês incorreto", MsgBoxStyle.Information, "Aviso")
        End Select
        Return NomeNumero
    End Function

    ''' <summary>
    ''' With no declared type, the parameter is Object, and each Case compares by late-bound
    ''' conversion. The numbering matches the Weekday function, but a .NET DayOfWeek value is
    ''' zero-based, so passing Monday (1) directly would yield "DOMINGO".
    ''' </summary>
    Public Shared Function ObterDiaDaSemana(ByVal NoDiaDaSemana) As String
        Dim DiaDaSemana As String = String.Empty
        Select Case NoDiaDaSemana
            Case 1
                DiaDaSemana = "DOMINGO"
            Case 2
                DiaDaSemana = "SEGUNDA-FEIRA"
            Case 3
                DiaDaSemana = "TERÇA-FEIRA"
            Case 4
                DiaDaSemana = "QUARTA-FEIRA"
            Case 5
                DiaDaSemana = "QUINTA-FEIRA"
            Case 6
                DiaDaSemana = "SEXTA-FEIRA"
            Case 7
                DiaDaSemana = "SABADO"
            Case Else
                MsgBox("Dia da semana esta incorreto", MsgBoxStyle.Information, "Aviso")
        End Select

        Return DiaDaSemana

    End Function
End Class
