' Stands in for the thermal printer libraries (a stub, not a product): Bematech's MP2032.DLL
' (BematechMPDLL2032) and Epson's InterfaceEpsonNF.dll (InterfaceEpsonNF), behind the calls the
' receipts make. Each call writes the matching ESC/POS commands to the port opened by IniciaPorta:
' a network printer ("host" or "host:port", port 9100 by default) or a device or file path.
' As in the libraries, 1 means done and 0 means failed.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Namespace BriviLio.Valor.Comum

    Public Class ImpressoraEscPos

        Private Shared Porta As Stream
        Private Shared Conexao As TcpClient
        Private Shared ReadOnly Codificacao As Text.Encoding = Text.Encoding.GetEncoding(1252)

        ''' <summary>Model code set by ConfiguraModeloImpressora (5 MP-4000 TH, 7 MP-4200 TH).</summary>
        Public Shared Property ModeloImpressora As Integer

        Public Shared Function IniciaPorta(ByVal DsPorta As String) As Integer
            Return Executar(Sub()
                                FechaPorta()
                                Dim Partes As String() = DsPorta.Split(":"c)
                                Dim Endereco As IPAddress = Nothing
                                If IPAddress.TryParse(Partes(0), Endereco) OrElse (Partes.Length = 2 AndAlso IsNumeric(Partes(1))) Then
                                    Conexao = New TcpClient(Partes(0), If(Partes.Length = 2, CInt(Partes(1)), 9100))
                                    Porta = Conexao.GetStream()
                                Else
                                    Porta = New FileStream(DsPorta, FileMode.OpenOrCreate, FileAccess.Write)
                                    If Porta.CanSeek Then Porta.Seek(0, SeekOrigin.End)
                                End If
                                ' ESC @ resets the printer, ESC t 16 selects code page 1252.
                                Enviar(&H1B, &H40, &H1B, &H74, 16)
                            End Sub)
        End Function

        Public Shared Function FechaPorta() As Integer
            If Porta IsNot Nothing Then Porta.Flush() : Porta.Dispose()
            If Conexao IsNot Nothing Then Conexao.Close()
            Porta = Nothing
            Conexao = Nothing
            Return 1
        End Function

        Public Shared Function ConfiguraModeloImpressora(ByVal NoModelo As Integer) As Integer
            ModeloImpressora = NoModelo
            Return 1
        End Function

        ''' <summary>
        ''' Prints the text. TipoLetra 1 is the condensed font; the other flags are 1 for on.
        ''' </summary>
        Public Shared Function FormataTX(ByVal DsTexto As String, ByVal TipoLetra As Integer, ByVal Italico As Integer, ByVal Sublinhado As Integer, ByVal Expandido As Integer, ByVal Enfatizado As Integer) As Integer
            Return Executar(Sub()
                                Enviar(&H1B, &H4D, If(TipoLetra = 1, 1, 0), &H1B, &H2D, Sublinhado, &H1B, &H45, Enfatizado, &H1D, &H21, If(Expandido = 1, &H11, 0))
                                Porta.Write(Codificacao.GetBytes(DsTexto), 0, Codificacao.GetByteCount(DsTexto))
                                Enviar(&H1B, &H40, &H1B, &H74, 16)
                            End Sub)
        End Function

        ''' <summary>
        ''' Bar code settings: GS h (height), GS w (width), GS H (text position), GS f (font). The
        ''' margin has no ESC/POS command and is not sent.
        ''' </summary>
        Public Shared Function ConfiguraCodigoBarras(ByVal Altura As Integer, ByVal Largura As Integer, ByVal PosicaoCaracteres As Integer, ByVal Fonte As Integer, ByVal Margem As Integer) As Integer
            Return Executar(Sub() Enviar(&H1D, &H68, Altura, &H1D, &H77, Math.Max(2, Largura), &H1D, &H48, PosicaoCaracteres, &H1D, &H66, Fonte))
        End Function

        ''' <summary>
        ''' Prints a QR code with GS ( k: module size, error correction 0-3 (L, M, Q, H), data, print.
        ''' </summary>
        Public Shared Function ImprimeCodigoQRCODE(ByVal ErrorCorrectionLevel As Integer, ByVal ModuleSize As Integer, ByVal CodeType As Integer, ByVal QRCodeVersion As Integer, ByVal EncodingModes As Integer, ByVal DsCodigo As String) As Integer
            Return Executar(Sub()
                                Dim Dados As Byte() = Codificacao.GetBytes(DsCodigo)
                                Dim Tamanho As Integer = Dados.Length + 3
                                Enviar(&H1B, &H61, 1)
                                Enviar(&H1D, &H28, &H6B, 3, 0, &H31, &H43, ModuleSize)
                                Enviar(&H1D, &H28, &H6B, 3, 0, &H31, &H45, &H30 + Math.Min(3, Math.Max(0, ErrorCorrectionLevel)))
                                Enviar(&H1D, &H28, &H6B, Tamanho Mod 256, Tamanho \ 256, &H31, &H50, &H30)
                                Porta.Write(Dados, 0, Dados.Length)
                                Enviar(&H1D, &H28, &H6B, 3, 0, &H31, &H51, &H30, &H1B, &H61, 0)
                            End Sub)
        End Function

        ''' <summary>
        ''' Prints the bitmap file as a raster image (GS v 0), dark pixels black.
        ''' </summary>
        Public Shared Function ImprimeBitmap(ByVal DsArquivo As String, ByVal Modo As Integer) As Integer
            Return Executar(Sub()
                                Using Imagem As New System.Drawing.Bitmap(DsArquivo)
                                    Dim BytesPorLinha As Integer = (Imagem.Width + 7) \ 8
                                    Dim Dados(BytesPorLinha * Imagem.Height - 1) As Byte
                                    For y As Integer = 0 To Imagem.Height - 1
                                        For x As Integer = 0 To Imagem.Width - 1
                                            If Imagem.GetPixel(x, y).GetBrightness() < 0.5 Then Dados(y * BytesPorLinha + x \ 8) = Dados(y * BytesPorLinha + x \ 8) Or CByte(&H80 >> (x Mod 8))
                                        Next
                                    Next
                                    Enviar(&H1D, &H76, &H30, 0, BytesPorLinha Mod 256, BytesPorLinha \ 256, Imagem.Height Mod 256, Imagem.Height \ 256)
                                    Porta.Write(Dados, 0, Dados.Length)
                                End Using
                            End Sub)
        End Function

        ''' <summary>
        ''' Feeds the paper and cuts it: Modo 0 full cut, 1 partial cut.
        ''' </summary>
        Public Shared Function AcionaGuilhotina(ByVal Modo As Integer) As Integer
            Return Executar(Sub() Enviar(&H1D, &H56, &H41 + If(Modo = 1, 1, 0), 3))
        End Function

        Private Shared Sub Enviar(ParamArray Bytes As Integer())
            Porta.Write(Bytes.Select(Function(b) CByte(b And &HFF)).ToArray(), 0, Bytes.Length)
        End Sub

        Private Shared Function Executar(ByVal Acao As Action) As Integer
            Try
                Acao()
                Return 1
            Catch
                Return 0
            End Try
        End Function

    End Class

    ''' <summary>Bematech MP2032.DLL calls.</summary>
    Public Class BematechMPDLL2032
        Inherits ImpressoraEscPos
    End Class

    ''' <summary>Epson InterfaceEpsonNF.dll calls.</summary>
    Public Class InterfaceEpsonNF
        Inherits ImpressoraEscPos
    End Class

End Namespace
