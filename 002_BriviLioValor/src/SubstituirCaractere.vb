''' <summary>
''' Text replacements for values written into SQL text (CaixaDALSQL): a number formatted with the
''' machine's decimal comma must reach SQL with a decimal point.
''' </summary>
Friend Module SubstituirCaractere

    Friend Function SubstituirVirgulaPorPonto(ByVal Texto As String) As String
        If Texto Is Nothing Then Return Texto
        Return Texto.Replace(",", ".")
    End Function

End Module
