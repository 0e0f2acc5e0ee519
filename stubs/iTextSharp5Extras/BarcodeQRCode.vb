' Stands in for iTextSharp 5's iTextSharp.text.pdf.BarcodeQRCode (a stub, not a product), which
' iTextSharp.LGPLv2.Core does not have. As in iTextSharp 5, the symbol comes from the ZXing QR
' encoder (here the ZXing.Net package): one image pixel per module, with the 4-module quiet zone,
' scaled up only when width and height ask for more.
Imports ZXing
Imports ZXing.QrCode

Namespace iTextSharp.text.pdf

    Public Class BarcodeQRCode

        Private ReadOnly Matriz As ZXing.Common.BitMatrix

        ''' <summary>
        ''' Encodes content at error correction level L unless the hints say otherwise.
        ''' </summary>
        Public Sub New(ByVal content As String, ByVal width As Integer, ByVal height As Integer, ByVal hints As IDictionary(Of EncodeHintType, Object))
            Matriz = New QRCodeWriter().encode(content, BarcodeFormat.QR_CODE, width, height, hints)
        End Sub

        ''' <summary>
        ''' The symbol as a 1-bit image, one pixel per module (a set bit is a light module), which
        ''' iTextSharp stores CCITT G4 compressed as iTextSharp 5 did.
        ''' </summary>
        Public Function GetImage() As iTextSharp.text.Image
            Dim Largura As Integer = Matriz.Width
            Dim Altura As Integer = Matriz.Height
            Dim BytesPorLinha As Integer = (Largura + 7) \ 8
            Dim Dados(BytesPorLinha * Altura - 1) As Byte
            For y As Integer = 0 To Altura - 1
                For x As Integer = 0 To Largura - 1
                    If Not Matriz(x, y) Then Dados(y * BytesPorLinha + x \ 8) = Dados(y * BytesPorLinha + x \ 8) Or CByte(&H80 >> (x Mod 8))
                Next
            Next
            Return iTextSharp.text.Image.GetInstance(Largura, Altura, 1, 1, Dados)
        End Function

    End Class

End Namespace
