' Produces a lowercase hexadecimal MD5 digest of a text with an optional prefix joined before it,
' and the one-argument overload uses an empty prefix.
Imports System.Text
Imports System.Security.Cryptography

Namespace Seguranca
    Public Class Hash

        Public Shared Function GerarMD5(ByVal texto As String) As String
            Return GerarMD5(String.Empty, texto)
        End Function

        Public Shared Function GerarMD5(ByVal senha As String, ByVal texto As String) As String
            texto = senha & texto

            Dim md5Hasher As New MD5CryptoServiceProvider()
            Dim hashedBytes As Byte()
            Dim encodedBytes As Byte()

            ' ASCII encoding turns each non-ASCII character into "?", so texts differing only
            ' there hash alike.
            encodedBytes = ASCIIEncoding.ASCII.GetBytes(texto)
            hashedBytes = md5Hasher.ComputeHash(encodedBytes)

            Dim senhaCriptografada As String = ""

            For Each byt As Byte In hashedBytes
                ' "x2" keeps leading zeros, so byte 10 becomes "0a" and the 16-byte digest always
                ' gives 32 characters.
                senhaCriptografada = senhaCriptografada & byt.ToString("x2")

            Next
            Return senhaCriptografada

        End Function

    End Class
End Namespace
