Imports System.Globalization

Namespace Conversor

    ''' <summary>
    ''' Conversões de texto e datas para Date.
    ''' </summary>
    Public Class ConverterStringParaData

        ''' <summary>
        ''' Só a data, sem a hora.
        ''' </summary>
        Public Shared Function ConverterParaData(ByVal Data As Date) As Date
            Return Data.Date
        End Function

        ''' <summary>
        ''' Texto lido pela máscara DsFormato, feita de AAAA ou AA (ano), MM (mês), DD (dia), HH (hora),
        ''' MI (minuto) e SS (segundo); só os primeiros caracteres do texto, tantos quantos a máscara,
        ''' são lidos. Ex.: "20240131120000[-3:BRT]" com "AAAAMMDD" dá 31/01/2024.
        ''' </summary>
        Public Shared Function ConverterParaData(ByVal DsData As String, ByVal DsFormato As String) As Date
            Dim DsMascara As String = DsFormato.ToUpperInvariant().Replace("AAAA", "yyyy").Replace("AA", "yy").Replace("DD", "dd").Replace("MI", "mm").Replace("SS", "ss")
            Dim DsTexto As String = DsData.Trim()
            If DsTexto.Length > DsFormato.Length Then DsTexto = DsTexto.Substring(0, DsFormato.Length)
            Return Date.ParseExact(DsTexto, DsMascara, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
