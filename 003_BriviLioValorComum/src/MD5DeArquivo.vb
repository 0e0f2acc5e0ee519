' Computes MD5 checksums of files in several text forms, encrypts and decrypts strings with DES,
' and prepares the application's working folders. The hash routines differ in output format and
' error handling. CompararAquivo compares two files' hyphenated hashes, and GerarMD5DoAquivo
' returns 32 uppercase hex digits and records each result through LogErrosEmTxt.Escrever in the
' GeradorMD5 folder. GerarMD5File and ObterMD5DeArquivo return lowercase hex. Encriptar and
' Desencriptar share the Chave and VetInicializacao arrays, so Desencriptar recovers Encriptar's
' output only while both arrays stay unchanged.
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.IO.IsolatedStorage
Public Class MD5DeArquivo
    ''' <summary>
    ''' The path is built from the executable's folder each time an instance is created.
    ''' </summary>
    Private DsNomeECaminhoArquivoPAFECF As String = My.Application.Info.DirectoryPath & "\PAF-ECF.ini"

    ''' <summary>
    ''' DES needs an 8-byte initialization vector; this array has exactly 8 entries and is used for
    ''' both encryption and decryption.
    ''' </summary>
    Public Shared VetInicializacao() As Byte = {18, 52, 86, 120, 144, 171, 205, 239}
    ''' <summary>
    ''' The key is the UTF-8 form of Constante.SENHA_HASH. DES accepts only an 8-byte key, so
    ''' CreateEncryptor and CreateDecryptor throw if that text does not encode to 8 bytes.
    ''' </summary>
    Public Shared Chave() As Byte = Encoding.UTF8.GetBytes(Constante.SENHA_HASH)

    Public Shared Function CompararAquivo(ByVal DsCaminhoArq1 As String, ByVal DsCaminhoArq2 As String) As Boolean

        Dim objMD5DeArquivo As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim objEncodificador As New Text.ASCIIEncoding

        ' Both paths are checked before any stream is opened, so a missing file raises an
        ' exception that names that path instead of a file-open error.
        If Not (IO.File.Exists(DsCaminhoArq1)) Then
            Throw New Exception("O arquivo " & DsCaminhoArq1 & " não existe")
        End If

        If Not (IO.File.Exists(DsCaminhoArq2)) Then
            Throw New Exception("O arquivo " & DsCaminhoArq2 & " não existe")
        End If

        Try


            Dim fs As New System.IO.FileStream(DsCaminhoArq1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim sr As New System.IO.StreamReader(fs)
            ' ComputeHash reads the FileStream to its end, and BitConverter renders the 16 digest
            ' bytes as uppercase hex pairs joined by hyphens.
            Dim bytesArq1() As Byte = objMD5DeArquivo.ComputeHash(fs)
            Dim md5Arq1 As String = BitConverter.ToString(bytesArq1)
            sr.Close()
            fs.Close()

            fs = New System.IO.FileStream(DsCaminhoArq2, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            sr = New System.IO.StreamReader(fs)
            ' The same provider can be reused because ComputeHash starts a fresh digest on each
            ' call.
            Dim bytesArq2() As Byte = objMD5DeArquivo.ComputeHash(fs)
            Dim md5Arq2 As String = BitConverter.ToString(bytesArq2)
            ' Equal digests give equal strings, so True means the two contents match by MD5; file
            ' names and dates play no part.
            CompararAquivo = (md5Arq1 = md5Arq2)
            sr.Close()
            fs.Close()

            bytesArq1 = Nothing
            bytesArq2 = Nothing

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Shared Function GerarMD5DoAquivo(ByVal DsCaminhoArq As String) As String
        '//Criação do objeto do algoritmo que gera o HASH MD5
        Dim objMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim arrValorHash As Byte()
        Dim MD5DeArquivo As String = String.Empty

        Try

            ' Returning inside Try still runs Finally, so a missing file is logged with an empty
            ' hash text, and the caller gets this message rather than an exception.
            If Not (IO.File.Exists(DsCaminhoArq)) Then
                Return "Não foi encontrado o caminho"
            End If

            '//Transforma a entrada em um array de bytes
            Dim fullPathEXE As String = DsCaminhoArq


            ' The whole file is loaded into memory before hashing.
            Dim inputBytes As Byte() = System.IO.File.ReadAllBytes(fullPathEXE)

            '//Calcula o checksum MD5
            arrValorHash = objMD5.ComputeHash(inputBytes)

            objMD5.Clear()
            '//Converter o valor calculado para hexadecimal
            MD5DeArquivo = BitConverter.ToString(arrValorHash).Replace("-", String.Empty).ToUpper
        Catch ex As Exception
            ' Errors come back as the message text, so callers can tell a failure from a hash only
            ' by its content; a successful result is always 32 hex characters.
            MD5DeArquivo = ex.Message

        Finally
            ' Every call, successful or not, appends an entry under C:\Valor\GeradorMD5 through
            ' the first Escrever overload, which also prunes files there older than four days.
            LogErrosEmTxt.Escrever("GeradorMD5", DsCaminhoArq & " MD5 : " & MD5DeArquivo, Nothing)

            objMD5.Clear()
            objMD5.Dispose()
            DsCaminhoArq = String.Empty


        End Try
        Return MD5DeArquivo
    End Function

    ''' <summary>
    ''' Uma função para criptografar dados usando um método específico DES
    ''' </summary>
    ''' <param name="Valor">O valor a ser encriptada</param>
    ''' <returns>Valor criptografado</returns>
    ''' <remarks></remarks>
    Public Shared Function Encriptar(ByVal Valor As String) As String

        Try

            Dim des As New DESCryptoServiceProvider
            Dim entrada() As Byte
            Dim saida() As Byte
            'Aqui pegamos o valor
            entrada = System.Text.Encoding.UTF8.GetBytes(Valor)

            'Fluxo de memória, que ocupar-se-á da manipulação da stream de dados
            Dim mStream As New MemoryStream()

            'Fluxo de encriptação, que manipulará a stream de forma a encriptar os dados. 
            Dim cStream As New CryptoStream(mStream, des.CreateEncryptor(Chave, VetInicializacao), _
                CryptoStreamMode.Write)

            'Escreva os dados de entrada no fluxo de encriptação
            cStream.Write(entrada, 0, entrada.Length)
            ' FlushFinalBlock pads and writes the last DES block; without it the trailing bytes
            ' stay inside the CryptoStream and the output comes out short.
            cStream.FlushFinalBlock()

            'Pegue a saida, e envie como Array[Byte]
            saida = mStream.ToArray()
            ' Base64 makes the ciphertext safe to store as text. The ciphertext length is always a
            ' multiple of 8 bytes: 5 UTF-8 bytes become one 8-byte block and 12 Base64 characters,
            ' and exactly 8 bytes become 16 because padding adds a full block.
            Return Convert.ToBase64String(saida)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Método que desencriptação utilizando criptografia DES
    ''' </summary>
    ''' <param name="Valor"></param>
    ''' <returns>Valor original</returns>
    ''' <remarks></remarks>
    Public Shared Function Desencriptar(ByVal Valor As String) As String

        Dim entrada() As Byte = New Byte(Valor.Length) {}

        Try

            Dim des As New DESCryptoServiceProvider()
            'Aqui pegamos o valor
            entrada = Convert.FromBase64String(Valor)

            Dim mStream As New MemoryStream()
            Dim cStream As New CryptoStream(mStream, des.CreateDecryptor(Chave, VetInicializacao), CryptoStreamMode.Write)
            cStream.Write(entrada, 0, entrada.Length)
            ' FlushFinalBlock checks and strips the padding, so a wrong key or altered input
            ' usually surfaces here as a CryptographicException.
            cStream.FlushFinalBlock()

            'Nova instancia do enconding, e pegamos os dados do tipo de UTF8
            Dim objEncoding As Encoding = System.Text.Encoding.UTF8

            'Traduzindo os dados em uma string, algo que podemos entender
            Return objEncoding.GetString(mStream.ToArray())

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Private Function GerarMD5DoAquivo2(ByVal Arquivo As String) As String

        ' System.Security.Cryptography.MD5 is written in full because this project also declares a
        ' class named MD5, which would otherwise be chosen and has no Create method.
        Using objMD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()

            Using stream As FileStream = File.OpenRead(Arquivo)


                ' The result is uppercase hex pairs joined by hyphens, the same form
                ' CompararAquivo compares.
                Return BitConverter.ToString(objMD5.ComputeHash(stream))

            End Using


        End Using

    End Function
    Public Function GerarMD5File(ByVal filepath As String, Optional ByVal raw_output As Boolean = False) As String
        Try
            Dim retVal As String = ""
            If Not (IO.File.Exists(filepath)) Then
                Throw New Exception("Arquivo inexistente")
            End If
            Dim myFile As FileStream = New FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim objMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
            ' ComputeHash fills objMD5.Hash, which the loop below reads.
            objMD5.ComputeHash(myFile)
            myFile.Close()
            Dim x As Integer
            ' With raw_output, each of the 16 bytes becomes one character with that code.
            ' Otherwise x2 gives two lowercase hex digits per byte, for 32 characters; for
            ' example, byte 10 becomes 0a.
            For x = 0 To objMD5.Hash.Length - 1
                If raw_output Then
                    retVal &= Convert.ToChar(objMD5.Hash(x))
                Else
                    retVal &= Convert.ToString(objMD5.Hash(x).ToString("x2"))
                End If
            Next

            Return retVal

        Catch ex As Exception
            ' Throw without an argument passes the exception on and keeps its original stack
            ' trace.
            Throw
        End Try
    End Function
End Class

''Classe para o calculo do MD5 - Inicio
Public Class MD5
    ''' <summary>
    ''' The function has no As clause, so callers receive the lowercase hex string typed as Object.
    ''' </summary>
    Public Shared Function ObterMD5DeArquivo(ByVal filePath As String)
        Dim objMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        ' The file is opened with read sharing and an 8192-byte buffer, so other readers of the
        ' file are not blocked.
        Dim fs As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
        objMD5.ComputeHash(fs)
        fs.Close()
        Dim hash() As Byte = objMD5.Hash
        Dim sb As StringBuilder = New StringBuilder()
        Dim b As Byte
        For Each b In hash
            ' X2 yields uppercase pairs, so 255 becomes FF. The ToLower below then gives the same
            ' 32-character lowercase form that GerarMD5File returns.
            sb.Append(String.Format("{0:X2}", b))
        Next b
        Dim resultadoMD5 As String = sb.ToString
        Return resultadoMD5.ToLower
    End Function


    Public Sub VerificarExistenciaTodosDiretorios()

        ' Dir with vbDirectory returns an empty string when no matching entry exists, so each
        ' folder under the executable's directory is created only when missing. MkDir creates a
        ' single level, which works because the application folder already exists.
        If Dir(My.Application.Info.DirectoryPath & "\LogErros", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\LogErros")
        End If
        If Dir(My.Application.Info.DirectoryPath & "\XmlOffLine", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\XmlOffLine")
        End If
        If Dir(My.Application.Info.DirectoryPath & "\Boleto", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\Boleto")
        End If
        If Dir(My.Application.Info.DirectoryPath & "\Xml310", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\Xml310")
        End If
        If Dir(My.Application.Info.DirectoryPath & "\XmlDeContingencia", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\XmlDeContingencia")
        End If
        If Dir(My.Application.Info.DirectoryPath & "\Danfe", vbDirectory) = "" Then
            MkDir(My.Application.Info.DirectoryPath & "\Danfe")
        End If

    End Sub

End Class
''Classe para o calculo do MD5 - Fim
