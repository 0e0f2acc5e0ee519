' Toggles percent signs on a text: if it has any "%", all are removed; otherwise "abc" becomes
' "%abc%".
Namespace Pesquisa
    Public Class PesquisaPorSemelhanca
        Public Shared Function IncluirOuExcluirCaractere(ByVal texto As String) As String
            If (InStr(1, texto, "%") > 0) Then
                Return Replace(texto, "%", "")
            Else
                Return "%" & texto & "%"
            End If
        End Function
    End Class
End Namespace
