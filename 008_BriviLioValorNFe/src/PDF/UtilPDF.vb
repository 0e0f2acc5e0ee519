' Supplies iTextSharp building blocks for PDF reports and, as a page event helper, draws a footer
' on every page. Once attached to a PdfWriter as its page event, OnEndPage runs as each page
' closes and writes a two-column row with the current date and the page number. The Texto, Titulo,
' Celula, Tabela and Logotipo helpers build paragraphs, cells and tables for callers to add to the
' document. Most text helpers go through FonteArial, so text defaults to black Arial at the
' requested size. Only the Celula overloads that take a font name, style and color use GetFonte
' instead.
Imports System.IO

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace PDF
Public Class UtilPDF
    Inherits PdfPageEventHelper

#Region "Propriedade"
    Public Property relatorio_tipo As Integer
    Public Property margem_superior As Single
    Public Property margem_inferior As Single
    Public Property margem_esquerda As Single
    Public Property margem_direita As Single

    'Relatorio
    Public Property tamanho_titulo As Integer
    Public Property tamanho_campo As Integer
    Public Property tamanho_rodape As Integer
    Public Property tamanho_texto As Integer
    Public Property showPageCount As Boolean
#End Region

#Region "Cabeçalho e Rodapé"
    Public Overrides Sub OnStartPage(writer As PdfWriter, doc As Document)
        Dim tbGrid As PdfPTable = New PdfPTable(1)

        ' WriteSelectedRows draws at absolute coordinates, so the table needs an absolute
        ' TotalWidth set before that call.
        tbGrid.TotalWidth = doc.PageSize.Width

        tbGrid.WriteSelectedRows(0, -1, 0, doc.PageSize.Height - 10, writer.DirectContent)
    End Sub

    ''' <summary>
    ''' iTextSharp calls this as each page completes, after the body content, so the footer is drawn
    ''' over that page's finished layout.
    ''' </summary>
    Public Overrides Sub OnEndPage(writer As PdfWriter, doc As Document)
        Dim ColunasNumberofCells = 2
        Dim RelativeColumnWidths = {1.0F, 1.0F}
        Dim tbGrid As PdfPTable = New PdfPTable(ColunasNumberofCells)

        tbGrid.SetWidths(RelativeColumnWidths)
        ' The table spans the full page width from x 0, so the cells below are padded by the
        ' document margins to line the footer text up with the body.
        tbGrid.TotalWidth = doc.PageSize.Width
        tbGrid.HorizontalAlignment = Element.ALIGN_CENTER

        ' The date uses the current culture's short date format and is read when each page ends,
        ' so a run that crosses midnight can stamp different dates on different pages.
        Dim Celula1 As PdfPCell = New PdfPCell(Texto(System.DateTime.Now.ToShortDateString, 7))
        Celula1.Border = 0
        Celula1.HorizontalAlignment = Element.ALIGN_LEFT
        Celula1.PaddingLeft = doc.LeftMargin

        ' doc.PageNumber is the number of the page being closed. On the third page the text reads
        ' "Página 3".
        Dim Celula2 As PdfPCell = New PdfPCell(Texto("Página " & doc.PageNumber.ToString, 7))
        Celula2.Border = 0
        Celula2.HorizontalAlignment = Element.ALIGN_RIGHT
        Celula2.PaddingRight = doc.RightMargin

        tbGrid.AddCell(Celula1)
        tbGrid.AddCell(Celula2)

        ' Rows 0 to -1 means all rows, and the y value is the table's top edge. With a bottom
        ' margin of 36 the row starts at y 41 and extends down into the bottom margin, below the
        ' body area.
        tbGrid.WriteSelectedRows(0, -1, 0, doc.BottomMargin + 5, writer.DirectContent)
    End Sub
#End Region

#Region "Funções"
    Private Enum Fonte
        Arial = 1
        Verdana = 2
        Helvetica = 3
    End Enum

    ''' <summary>
    ''' Style takes iTextSharp font style flags such as Font.BOLD. Color is passed to FontFactory
    ''' unchanged.
    ''' </summary>
    Public Function GetFonte(Fonte As String, Tamanho As Integer, Style As Integer, color As iTextSharp.text.BaseColor) As iTextSharp.text.Font
        Dim resultado As iTextSharp.text.Font
        resultado = FontFactory.GetFont(Fonte, Tamanho, Style, color)
        Return resultado
    End Function

    Public Function FonteArial(ByVal tamanho As Integer) As iTextSharp.text.Font
        Dim resultado As iTextSharp.text.Font
        resultado = FontFactory.GetFont("Arial", tamanho, iTextSharp.text.BaseColor.BLACK)
        Return resultado
    End Function

    Public Function FonteVerdana(ByVal tamanho As Integer) As iTextSharp.text.Font
        Dim resultado As iTextSharp.text.Font
        resultado = FontFactory.GetFont("Verdana", tamanho, iTextSharp.text.BaseColor.BLACK)
        Return resultado
    End Function

    Public Function FontHelvetica(ByVal tamanho As Integer) As iTextSharp.text.Font
        Dim resultado As iTextSharp.text.Font
        resultado = FontFactory.GetFont("Helvetica", tamanho, iTextSharp.text.BaseColor.BLACK)
        Return resultado
    End Function


    ''' <summary>
    ''' The paragraph holds only a line feed, so adding it pushes the following content down by one
    ''' line in the default font.
    ''' </summary>
    Public Function QuebraLinha() As iTextSharp.text.Paragraph
        Dim frase As iTextSharp.text.Phrase
        Dim paragrafo As iTextSharp.text.Paragraph

        frase = New iTextSharp.text.Phrase(vbLf)
        paragrafo = New iTextSharp.text.Paragraph(frase)

        Return paragrafo
    End Function

    Public Function Texto(ByVal conteudo As String, ByVal tamanho As Integer) As iTextSharp.text.Paragraph
        Dim frase As iTextSharp.text.Phrase
        Dim paragrafo As iTextSharp.text.Paragraph

        frase = New iTextSharp.text.Phrase(conteudo, FonteArial(tamanho))
        paragrafo = New iTextSharp.text.Paragraph(frase)

        Return paragrafo
    End Function

    ''' <summary>
    ''' alinhamento 0 gives left, 1 centre and 2 right alignment. Any other value matches no case
    ''' and leaves the paragraph's default alignment.
    ''' </summary>
    Public Function Texto(ByVal conteudo As String, ByVal tamanho As Integer, ByVal alinhamento As Integer) As iTextSharp.text.Paragraph
        Dim frase As iTextSharp.text.Phrase
        Dim paragrafo As iTextSharp.text.Paragraph

        frase = New iTextSharp.text.Phrase(conteudo, FonteArial(tamanho))
        paragrafo = New iTextSharp.text.Paragraph(frase)

        Select Case alinhamento
            Case 0
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_LEFT
            Case 1
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_CENTER
            Case 2
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_RIGHT
        End Select

        Return paragrafo
    End Function

    Public Function Titulo(ByVal texto As String, ByVal tamanho As Integer) As iTextSharp.text.Paragraph
        Dim frase As iTextSharp.text.Phrase
        Dim paragrafo As iTextSharp.text.Paragraph

        frase = New iTextSharp.text.Phrase(texto, FonteArial(tamanho))
        paragrafo = New iTextSharp.text.Paragraph(frase)

        Return paragrafo
    End Function

    ''' <summary>
    ''' Uses the same 0/1/2 alignment mapping as the three-argument Texto overload, so keep the two
    ''' in step if either changes.
    ''' </summary>
    Public Function TextoAlinhamnto(ByVal texto As String, ByVal tamanho As Integer, ByVal alinhamento As Integer) As iTextSharp.text.Paragraph
        Dim frase As iTextSharp.text.Phrase
        Dim paragrafo As iTextSharp.text.Paragraph

        frase = New iTextSharp.text.Phrase(texto, FonteArial(tamanho))
        paragrafo = New iTextSharp.text.Paragraph(frase)

        Select Case alinhamento
            Case 0
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_LEFT
            Case 1
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_CENTER
            Case 2
                paragrafo.Alignment = iTextSharp.text.Element.ALIGN_RIGHT
        End Select

        Return paragrafo
    End Function

    ''' <summary>
    ''' Looks for Logo.jpg in the application's base directory rather than the working directory, so
    ''' the file must be deployed beside the executable.
    ''' </summary>
    Public Function Logotipo() As PdfPCell
        Dim tabela As PdfPCell

        If File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logo.jpg")) Then
            Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logo.jpg"))

            ' Scales both dimensions to 30 percent. A 500 by 200 image becomes 150 by 60.
            img.ScalePercent(30.0F)

            tabela = New PdfPCell(img)
            tabela.Border = iTextSharp.text.Rectangle.NO_BORDER
            tabela.Padding = 20
            ' 2 is the value of Element.ALIGN_RIGHT, so the logo sits at the right of its cell.
            tabela.HorizontalAlignment = 2

            Return tabela
        Else
            ' When the file is missing an empty cell is still returned, so a caller adding it to a
            ' table still fills one column of the row.
            Return New PdfPCell
        End If
    End Function

#End Region

#Region "Tabela"
    Public Function Tabela(ByVal colunas As Integer) As iTextSharp.text.pdf.PdfPTable
        Dim resultado As PdfPTable

        resultado = New PdfPTable(colunas)

        Return resultado
    End Function

    ''' <summary>
    ''' Builds the new table from an existing one through PdfPTable's copying constructor.
    ''' </summary>
    Public Function Tabela(ByVal origem As PdfPTable) As iTextSharp.text.pdf.PdfPTable
        Dim resultado As PdfPTable

        resultado = New PdfPTable(origem)

        Return resultado
    End Function
#End Region

#Region "Celula"
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(New Phrase(texto, FonteArial(tamanho)))

        Return resultado
    End Function

    ''' <summary>
    ''' One width is applied to all four sides. 0 hides the borders and 0.5 draws a thin frame.
    ''' </summary>
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal border As Single) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(New Phrase(texto, FonteArial(tamanho)))
        resultado.BorderWidthBottom = border
        resultado.BorderWidthLeft = border
        resultado.BorderWidthRight = border
        resultado.BorderWidthTop = border

        Return resultado
    End Function

    ''' <summary>
    ''' alinhamento goes straight to HorizontalAlignment, so it must be an Element.ALIGN_* value.
    ''' Left, centre and right are 0, 1 and 2, the same numbers Texto maps.
    ''' </summary>
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal border As Single, ByVal alinhamento As Integer) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(New Phrase(texto, FonteArial(tamanho)))
        resultado.BorderWidthBottom = border
        resultado.BorderWidthLeft = border
        resultado.BorderWidthRight = border
        resultado.BorderWidthTop = border
        resultado.HorizontalAlignment = alinhamento

        Return resultado
    End Function

    ''' <summary>
    ''' The font comes from GetFonte by name, so callers choose family, style and color here instead
    ''' of the fixed black Arial.
    ''' </summary>
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal border As Single, ByVal alinhamento As Integer, ByVal Fonte As String, ByVal Style As Integer, ByVal color As iTextSharp.text.BaseColor) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(New Phrase(texto, GetFonte(Fonte, tamanho, Style, color)))
        resultado.BorderWidthBottom = border
        resultado.BorderWidthLeft = border
        resultado.BorderWidthRight = border
        resultado.BorderWidthTop = border
        resultado.HorizontalAlignment = alinhamento

        Return resultado
    End Function

    ''' <summary>
    ''' Each side gets its own width. Top 0, left 0, right 0 and bottom 1 draws only a rule under
    ''' the text.
    ''' </summary>
    Public Function Celula(ByVal texto As String, ByVal tamanho As Integer, ByVal BorderWidthTop As Single, ByVal BorderWidthLeft As Single, BorderWidthRight As Single, BorderWidthBottom As Single, ByVal alinhamento As Integer, ByVal Fonte As String, ByVal Style As Integer, ByVal color As iTextSharp.text.BaseColor) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(New Phrase(texto, GetFonte(Fonte, tamanho, Style, color)))
        resultado.BorderWidthTop = BorderWidthTop
        resultado.BorderWidthLeft = BorderWidthLeft
        resultado.BorderWidthRight = BorderWidthRight
        resultado.BorderWidthBottom = BorderWidthBottom
        resultado.HorizontalAlignment = alinhamento

        Return resultado
    End Function

    Public Function Celula(ByVal img As iTextSharp.text.Image) As iTextSharp.text.pdf.PdfPCell
        Dim resultado As PdfPCell

        resultado = New PdfPCell(img)

        Return resultado
    End Function
#End Region

End Class
End Namespace
