Imports System.Globalization

Namespace Conversor

    ''' <summary>
    ''' Conversões de valores para Decimal.
    ''' </summary>
    Public Class ConverterStringParaDecimal

        ''' <summary>
        ''' Valor gravado nos XML fiscais (ponto como separador decimal, ex.: "1234.50") como
        ''' Decimal, qualquer que seja a cultura da thread. Vazio ou Nothing dá 0.
        ''' </summary>
        Public Shared Function Converter(ByVal DsValor As String) As Decimal
            If String.IsNullOrWhiteSpace(DsValor) Then Return 0D
            Return Decimal.Parse(DsValor.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Qualquer valor numérico como Decimal; texto é lido como em Converter.
        ''' </summary>
        Public Shared Function ConverterParaDecimal(ByVal Valor As Object) As Decimal
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return 0D
            If TypeOf Valor Is String Then Return Converter(CStr(Valor))
            Return Convert.ToDecimal(Valor, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
