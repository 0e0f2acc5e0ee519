Imports System.Globalization

Namespace Conversor

    ''' <summary>
    ''' Conversões para Single.
    ''' </summary>
    Public Class ParaSingle

        ''' <summary>
        ''' Número de ponto flutuante IEEE 754 de precisão simples escrito como 8 dígitos hexadecimais,
        ''' o mais significativo primeiro, como os medidores de tanque devolvem volumes
        ''' (ex.: "42C80000" dá 100).
        ''' </summary>
        Public Shared Function ConvertHexToSingle(ByVal DsHex As String) As Single
            Dim Bits As UInteger = UInteger.Parse(DsHex.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Return BitConverter.ToSingle(BitConverter.GetBytes(Bits), 0)
        End Function

    End Class

End Namespace
