' Turns a string into Base64 ciphertext with Rijndael in CBC mode and back, deriving the key from
' a passphrase through PasswordDeriveBytes. The two-argument overloads pass fixed salt, hash name,
' iteration count, IV and key size to the full overloads. Text encrypted by a short overload is
' therefore recovered only by the short decrypt with the same passphrase. Encryption runs UTF-8
' bytes through a CryptoStream into a MemoryStream and then to Base64, and decryption runs those
' steps backward. Each call builds its own key, transform and streams, so no state is shared
' between calls.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Seguranca
    Public Class Cripto

        Public Shared Function Criptografar(ByVal plainText As String,
                                        ByVal passPhrase As String) As String
            ' The salt, "SHA1", 2 iterations, the IV string and 256 here must stay identical to
            ' those in the short DesCriptografar, or earlier ciphertext can no longer be
            ' decrypted.
            Return Criptografar(plainText, _
                                   passPhrase, _
                                   "s@1tValue", _
                                   "SHA1", _
                                   2, _
                                   "@1B2c3D4e5F6g7H8", _
                                   256)
        End Function


        ''' <summary>
        ''' Every parameter except plainText must equal the ones later given to DesCriptografar,
        ''' since the same passphrase, salt, hash, iterations and IV must rebuild the same key.
        ''' </summary>
        Public Shared Function Criptografar(ByVal plainText As String, _
                                        ByVal passPhrase As String, _
                                        ByVal saltValue As String, _
                                        ByVal hashAlgorithm As String, _
                                        ByVal passwordIterations As Integer, _
                                        ByVal initVector As String, _
                                        ByVal keySize As Integer) As String
            Dim initVectorBytes As Byte()

            ' Rijndael's default block is 128 bits, so the IV string must give exactly 16 ASCII
            ' bytes for CreateEncryptor to accept it.
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()

            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim plainTextBytes As Byte()

            plainTextBytes = Encoding.UTF8.GetBytes(plainText)

            Dim password As PasswordDeriveBytes

            password = New PasswordDeriveBytes(passPhrase, _
                                               saltValueBytes, _
                                               hashAlgorithm, _
                                               passwordIterations)

            Dim keyBytes As Byte()

            ' keySize is in bits and "/" is floating division, so 256 gives 256 / 8 = 32.0, CInt
            ' makes 32, and a 32-byte key is requested.
            keyBytes = password.GetBytes(CInt(keySize / 8))

            Dim symmetricKey As RijndaelManaged

            symmetricKey = New RijndaelManaged()

            ' CBC chains each block to the one before, and the default PKCS7 padding fills the
            ' last block, so ciphertext length is always a multiple of 16.
            symmetricKey.Mode = CipherMode.CBC

            Dim encryptor As ICryptoTransform

            encryptor = symmetricKey.CreateEncryptor(keyBytes, _
                                                     initVectorBytes)

            Dim memoryStream As MemoryStream

            memoryStream = New MemoryStream()

            Dim cryptoStream As CryptoStream

            cryptoStream = New CryptoStream(memoryStream, _
                                            encryptor, _
                                            CryptoStreamMode.Write)

            cryptoStream.Write(plainTextBytes, _
                               0, _
                               plainTextBytes.Length)

            ' This writes the padded final block; without it the last partial block never reaches
            ' memoryStream and decryption fails.
            cryptoStream.FlushFinalBlock()

            Dim cipherTextBytes As Byte()

            cipherTextBytes = memoryStream.ToArray()

            memoryStream.Close()
            cryptoStream.Close()

            Dim cipherText As String

            ' Base64 makes the binary ciphertext safe to store as text, e.g. in the registry
            ' helper above.
            cipherText = Convert.ToBase64String(cipherTextBytes)

            Return cipherText
        End Function


        Public Shared Function DesCriptografar(ByVal cipherText As String, _
                                          ByVal passPhrase As String) As String

            Return DesCriptografar(cipherText, _
                                   passPhrase, _
                                   "s@1tValue", _
                                   "SHA1", _
                                   2, _
                                   "@1B2c3D4e5F6g7H8", _
                                   256)
        End Function

        ''' <summary>
        ''' Reverses the long Criptografar and needs the same passphrase, salt, hash name,
        ''' iterations, IV and key size. Other values usually make the padding check throw a
        ''' CryptographicException instead of returning text.
        ''' </summary>
        Public Shared Function DesCriptografar(ByVal cipherText As String, _
                                         ByVal passPhrase As String, _
                                         ByVal saltValue As String, _
                                         ByVal hashAlgorithm As String, _
                                         ByVal passwordIterations As Integer, _
                                         ByVal initVector As String, _
                                         ByVal keySize As Integer) As String
            Dim initVectorBytes As Byte()

            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()

            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim cipherTextBytes As Byte()

            ' Input that is not valid Base64 throws a FormatException here, before any decryption.
            cipherTextBytes = Convert.FromBase64String(cipherText)

            Dim password As PasswordDeriveBytes

            password = New PasswordDeriveBytes(passPhrase, _
                                               saltValueBytes, _
                                               hashAlgorithm, _
                                               passwordIterations)

            Dim keyBytes As Byte()

            keyBytes = password.GetBytes(CInt(keySize / 8))

            Dim symmetricKey As RijndaelManaged

            symmetricKey = New RijndaelManaged()

            symmetricKey.Mode = CipherMode.CBC

            Dim decryptor As ICryptoTransform

            decryptor = symmetricKey.CreateDecryptor(keyBytes, _
                                                     initVectorBytes)

            Dim memoryStream As MemoryStream

            memoryStream = New MemoryStream(cipherTextBytes)

            Dim cryptoStream As CryptoStream

            cryptoStream = New CryptoStream(memoryStream, _
                                           decryptor, _
                                           CryptoStreamMode.Read)

            Dim plainTextBytes As Byte()

            ' ReDim sets an upper bound, so the buffer has cipherTextBytes.Length + 1 elements.
            ' Padding only adds bytes, so the plaintext always fits: a 5-byte text gives 16 cipher
            ' bytes and a 17-byte buffer.
            ReDim plainTextBytes(cipherTextBytes.Length)

            Dim decryptedByteCount As Integer

            decryptedByteCount = 0

            Dim bytesRead As Integer

            ' Read may return fewer bytes than asked, so it repeats until it returns 0, adding
            ' each count to decryptedByteCount.
            Do
                bytesRead = cryptoStream.Read(plainTextBytes, _
                                              decryptedByteCount, _
                                              plainTextBytes.Length - decryptedByteCount)
                decryptedByteCount += bytesRead
            Loop While bytesRead > 0

            memoryStream.Close()
            cryptoStream.Close()

            Dim plainText As String

            ' Only the decryptedByteCount bytes actually filled are decoded, so the unused tail of
            ' the buffer is left out.
            plainText = Encoding.UTF8.GetString(plainTextBytes, _
                                                0, _
                                                decryptedByteCount)

            Return plainText
        End Function

    End Class
End Namespace
