Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' A throwaway self-signed certificate made with openssl and put in the current user's personal
''' store for the test, where certificado.GetCertificado looks it up by serial number. Under Mono
''' the store keeps only the certificate, so the key pair is also kept in Mono's key store under the
''' container name Mono gives the certificate. Mono's store leaves the key off some of openssl's key
''' pairs (always the same ones), and now and then doesn't list one it was just given; such a
''' certificate is removed and made again. Dispose removes both.
''' </summary>
Public NotInheritable Class CertificadoDeTeste
    Implements IDisposable

    Public Certificado As X509Certificate2
    Private Chave As RSACryptoServiceProvider

    Public Sub New()
        For Tentativa As Integer = 1 To 10
            Criar()
            Dim Guardado As X509Certificate2 = Armazenado()
            If Guardado IsNot Nothing AndAlso Guardado.HasPrivateKey Then Return
            Dispose()
        Next
        Throw New Exception("O repositório do Mono não guardou a chave de nenhum certificado de teste.")
    End Sub

    Private Function Armazenado() As X509Certificate2
        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Repositorio.Open(OpenFlags.ReadOnly)
        Try
            Dim Achados As X509Certificate2Collection = Repositorio.Certificates.Find(X509FindType.FindBySerialNumber, Certificado.SerialNumber, False)
            Return If(Achados.Count > 0, Achados(0), Nothing)
        Finally
            Repositorio.Close()
        End Try
    End Function

    Private Sub Criar()
        Dim Pasta As String = Path.Combine(Path.GetTempPath(), "nfe-teste-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Pasta)
        Try
            OpenSsl(Pasta, "req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -days 2 -subj ""/CN=EMITENTE DE TESTE:11222333000181""")
            OpenSsl(Pasta, "pkcs12 -export -in c.pem -inkey k.pem -out c.pfx -passout pass:teste -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
            Certificado = New X509Certificate2(Path.Combine(Pasta, "c.pfx"), "teste", X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet)
        Finally
            Directory.Delete(Pasta, True)
        End Try

        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            Chave = New RSACryptoServiceProvider(New CspParameters() With {.KeyContainerName = ContainerMono(Certificado)})
            Chave.ImportParameters(Certificado.GetRSAPrivateKey().ExportParameters(True))
            Chave.PersistKeyInCsp = True
        End If

        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Repositorio.Open(OpenFlags.ReadWrite)
        Repositorio.Add(Certificado)
        Repositorio.Close()
    End Sub

    Public ReadOnly Property SerialNumber As String
        Get
            Return Certificado.SerialNumber
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Repositorio.Open(OpenFlags.ReadWrite)
        Repositorio.Remove(Certificado)
        Repositorio.Close()
        If Chave IsNot Nothing Then
            Chave.PersistKeyInCsp = False
            Chave.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Mono names the key container of a stored certificate after the hash of its to-be-signed part
    ''' (SHA-256 for openssl's default signature), in upper-case hex.
    ''' </summary>
    Private Shared Function ContainerMono(ByVal Cert As X509Certificate2) As String
        Dim Dados As Byte() = Cert.RawData
        Dim Inicio As Integer = 2 + If(Dados(1) > &H80, Dados(1) - &H80, 0)
        Dim BytesDoTamanho As Integer = If(Dados(Inicio + 1) > &H80, Dados(Inicio + 1) - &H80, 0)
        Dim Tamanho As Integer = Dados(Inicio + 1)
        If BytesDoTamanho > 0 Then
            Tamanho = 0
            For i As Integer = 0 To BytesDoTamanho - 1
                Tamanho = Tamanho * 256 + Dados(Inicio + 2 + i)
            Next
        End If
        Dim Tbs(2 + BytesDoTamanho + Tamanho - 1) As Byte
        Array.Copy(Dados, Inicio, Tbs, 0, Tbs.Length)
        Using Sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(Sha.ComputeHash(Tbs)).Replace("-", "")
        End Using
    End Function

    Private Shared Sub OpenSsl(ByVal Pasta As String, ByVal Argumentos As String)
        Dim Inicio As New ProcessStartInfo("openssl", Argumentos) With {.WorkingDirectory = Pasta, .UseShellExecute = False, .RedirectStandardError = True}
        Using Processo As Process = Process.Start(Inicio)
            Dim Erro As String = Processo.StandardError.ReadToEnd()
            Processo.WaitForExit()
            If Processo.ExitCode <> 0 Then Throw New Exception("openssl " & Argumentos & ": " & Erro)
        End Using
    End Sub

End Class
