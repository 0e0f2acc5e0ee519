Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace PDF
''' <summary>
''' Base of the CT-e reports: fonts, line breaks and table cells of iTextSharp. It inherits Util, so
''' a report reaches ObterConxao and Deserializar directly.
''' </summary>
Public Class UtilPDF
    Inherits Util

    ''' <summary>
    ''' Style takes iTextSharp Font style flags (Font.BOLD = 1...). Names not registered with
    ''' FontFactory (Arial, Times New Roman) fall back to Helvetica.
    ''' </summary>
    Public Function GetFonte(Fonte As String, Tamanho As Integer, Style As Integer, color As BaseColor) As Font
        Return FontFactory.GetFont(Fonte, Tamanho, Style, color)
    End Function

    Public Function FonteArial(ByVal tamanho As Integer) As Font
        Return FontFactory.GetFont("Arial", tamanho, BaseColor.Black)
    End Function

    ''' <summary>
    ''' A paragraph holding one line feed: one blank line.
    ''' </summary>
    Public Function QuebraLinha() As Paragraph
        Return New Paragraph(New Phrase(vbLf))
    End Function

    ''' <summary>
    ''' One border width for the four sides (0 hides it); alinhamento is an Element.ALIGN_* value.
    ''' </summary>
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal border As Single, ByVal alinhamento As Integer) As PdfPCell
        Return Celula(New Phrase(texto, FonteArial(tamanho)), border, alinhamento)
    End Function

    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal border As Single, ByVal alinhamento As Integer, ByVal Fonte As String, ByVal Style As Integer, ByVal color As BaseColor) As PdfPCell
        Return Celula(New Phrase(texto, GetFonte(Fonte, tamanho, Style, color)), border, alinhamento)
    End Function

    Private Function Celula(ByVal frase As Phrase, ByVal border As Single, ByVal alinhamento As Integer) As PdfPCell
        Dim resultado As New PdfPCell(frase)
        resultado.BorderWidthBottom = border
        resultado.BorderWidthLeft = border
        resultado.BorderWidthRight = border
        resultado.BorderWidthTop = border
        resultado.HorizontalAlignment = alinhamento
        Return resultado
    End Function

End Class
End Namespace
