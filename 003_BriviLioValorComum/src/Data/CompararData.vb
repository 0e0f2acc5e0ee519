''' <summary>
''' Returns the earlier of two DateTimes; when they are equal, Data2 is returned.
''' </summary>
Public Class CompararData
    Public Shared Function ObterMenorData(ByVal Data1 As DateTime, ByVal Data2 As DateTime) As DateTime
        If Data1 < Data2 Then
            Return Data1
        Else
            Return Data2
        End If
    End Function

End Class
