Imports System.Drawing
Imports System.IO
Imports System.Text

''' <summary>
''' Text helpers for slips, export files and plain logs.
''' </summary>
Public Class Texto

    ''' <summary>
    ''' Fits DsTexto to exactly NoTamanho columns: a longer text is cut, a shorter one is filled
    ''' with DsPreenchimento on the side the alignment leaves free (both sides when centred).
    ''' </summary>
    Public Shared Function FixaTamanhoVariavel(ByVal DsTexto As String, ByVal NoTamanho As Integer, ByVal DsPreenchimento As String, ByVal Alinhamento As ContentAlignment) As String
        Dim Texto As String = If(DsTexto, String.Empty)
        Dim Preenchimento As Char = If(String.IsNullOrEmpty(DsPreenchimento), " "c, DsPreenchimento(0))
        If Texto.Length >= NoTamanho Then
            Return Texto.Substring(0, NoTamanho)
        End If
        Select Case Alinhamento
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                Return Texto.PadLeft(NoTamanho, Preenchimento)
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                Dim NoEsquerda As Integer = (NoTamanho - Texto.Length) \ 2
                Return Texto.PadLeft(Texto.Length + NoEsquerda, Preenchimento).PadRight(NoTamanho, Preenchimento)
            Case Else
                Return Texto.PadRight(NoTamanho, Preenchimento)
        End Select
    End Function

    ''' <summary>
    ''' Breaks DsTexto into lines of at most NoColunas characters.
    ''' </summary>
    Public Shared Function QuebraDeLinha(ByVal DsTexto As String, ByVal NoColunas As Integer) As String
        Dim Resultado As New StringBuilder
        Dim Texto As String = If(DsTexto, String.Empty)
        For NoInicio As Integer = 0 To Texto.Length - 1 Step NoColunas
            If NoInicio > 0 Then Resultado.Append(vbCrLf)
            Resultado.Append(Texto.Substring(NoInicio, Math.Min(NoColunas, Texto.Length - NoInicio)))
        Next
        Return Resultado.ToString()
    End Function

    ''' <summary>
    ''' Replaces accented letters by their plain form, e.g. "Ação" gives "Acao".
    ''' </summary>
    Public Shared Function RemoveAcentos(ByVal DsTexto As String) As String
        If String.IsNullOrEmpty(DsTexto) Then Return DsTexto
        Dim Decomposto As String = DsTexto.Normalize(NormalizationForm.FormD)
        Dim Resultado As New StringBuilder
        For Each Caracter As Char In Decomposto
            If Globalization.CharUnicodeInfo.GetUnicodeCategory(Caracter) <> Globalization.UnicodeCategory.NonSpacingMark Then
                Resultado.Append(Caracter)
            End If
        Next
        Return Resultado.ToString().Normalize(NormalizationForm.FormC)
    End Function

    ''' <summary>
    ''' Keeps only letters and digits, e.g. "12.345.678/0001-90" gives "12345678000190".
    ''' </summary>
    Public Shared Function SubstituiCaracteresEspeciais(ByVal DsTexto As String) As String
        If DsTexto Is Nothing Then Return String.Empty
        Return New String(RemoveAcentos(DsTexto).Where(Function(Caracter) Char.IsLetterOrDigit(Caracter)).ToArray())
    End Function

    ''' <summary>
    ''' Appends DsMensagem as one line to DsCaminho\NmArquivo.txt, creating the folder if needed.
    ''' </summary>
    Public Shared Sub Escrever(ByVal DsCaminho As String, ByVal NmArquivo As String, ByVal DsMensagem As String)
        Directory.CreateDirectory(DsCaminho)
        File.AppendAllText(Path.Combine(DsCaminho, NmArquivo & ".txt"), DsMensagem & Environment.NewLine, Encoding.GetEncoding("ISO-8859-1"))
    End Sub

    ''' <summary>
    ''' Writes the whole content to the open stream of an export file; the caller closes it.
    ''' </summary>
    Public Shared Sub GravaArquivoTexto(ByVal Arquivo As Stream, ByVal DsConteudo As String)
        Dim Bytes As Byte() = Encoding.GetEncoding("ISO-8859-1").GetBytes(DsConteudo)
        Arquivo.Write(Bytes, 0, Bytes.Length)
        Arquivo.Flush()
    End Sub

    ''' <summary>
    ''' Writes the content to the file at DsCaminhoArquivo, replacing what it held.
    ''' </summary>
    Public Shared Sub GravaLinhaArquivoTexto(ByVal DsCaminhoArquivo As String, ByVal DsConteudo As String)
        File.WriteAllText(DsCaminhoArquivo, DsConteudo, Encoding.GetEncoding("ISO-8859-1"))
    End Sub

End Class
