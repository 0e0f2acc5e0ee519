Imports System.Globalization

Namespace Conversor

    ''' <summary>
    ''' Conversões para Integer.
    ''' </summary>
    Public Class ParaInteiro

        ''' <summary>
        ''' Texto numérico como Integer (ex.: o código de banco "0341" dá 341); vazio, Nothing ou
        ''' texto que não é número dá 0.
        ''' </summary>
        Public Shared Function Converter(ByVal DsValor As String) As Integer
            Dim Valor As Integer
            If String.IsNullOrWhiteSpace(DsValor) Then Return 0
            If Integer.TryParse(DsValor.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, Valor) Then Return Valor
            Return 0
        End Function

    End Class

End Namespace
