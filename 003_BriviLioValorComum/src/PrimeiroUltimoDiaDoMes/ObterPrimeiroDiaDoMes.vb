' Month-boundary helpers built on the Visual Basic DateSerial and DateAdd functions, which roll
' overflowing months and days into adjacent months and years.
Namespace PrimeiroUltimoDiaDoMes
Public Class ObterPrimeiroDiaDoMes

    Public Shared Function PrimeiroDiaMes(ByVal DtInicioEvento As DateTime) As DateTime
        Dim PrimeiroDia As DateTime
        ' The time of day is dropped, so day 15 at 14:00 becomes day 1 at 00:00.
        PrimeiroDia = DateSerial(Year(DtInicioEvento), Month(DtInicioEvento), 1)

        Return PrimeiroDia
    End Function

    Public Shared Function UltimoDataDoMes(ByVal DtFimEvento As DateTime) As DateTime
        ' Steps to the first day of the next month and subtracts one day. This handles December
        ' rolling into the next year, as well as leap-year February.
        Dim UltimoDia As DateTime = DateAdd("m", 1, DateSerial(Year(DtFimEvento), Month(DtFimEvento), 1))
        UltimoDia = DateAdd("d", -1, UltimoDia)
        Return UltimoDia
    End Function

    Public Shared Function UltimoDataDoMes(ByVal Ano As Integer, ByVal Mes As Integer) As DateTime
        ' Day 0 of the following month is the last day of Mes. For Mes 12, month 13 rolls into
        ' January of Ano+1, so the result is 31 December of Ano.
        Return DateSerial(Ano, Mes + 1, 0)
    End Function


    Public Shared Function UltimoDiaDoMes(ByVal Ano As Integer, ByVal Mes As Integer) As Integer
        ' Uses the same day-0 rule but returns only the day number, for example 29 for February in
        ' a leap year.
        Return DateSerial(Ano, Mes + 1, 0).Day
    End Function

End Class
End Namespace
