Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The web app as a terminal reaches it: ./start (nginx, fastcgi-mono-server4 and the SQL Server and
''' Beblue stand-ins) on free loopback ports, with a new database holding the schema, its first rows
''' and DadosDoTerminal.sql. "./start stop" ends it all.
''' </summary>
Public Class AppFixture
    Implements IDisposable

    ''' <summary>md5('POSSITEF'), the password DadosDoTerminal.sql gives the system user.</summary>
    Private Const SenhaUsuarioSistema As String = "795a08e336a7d64a93c798a0e2abd914"

    Public ReadOnly Raiz As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public ReadOnly Cliente As HttpClient
    Private ReadOnly _pasta As String = Path.Combine(Path.GetTempPath(), "web-testes-" & Guid.NewGuid().ToString("N"))
    ''' <summary>Where the app keeps the terminals' files (ParametroTerminalTEF), new for each run.</summary>
    Public ReadOnly PastaTerminais As String = Path.Combine(_pasta, "TerminaisTEF")
    Private ReadOnly _ambiente As New Dictionary(Of String, String)

    Public Sub New()
        Directory.CreateDirectory(_pasta)
        Dim PortaBeblue As Integer = PortaLivre()
        Dim ArquivoEnderecos As String = Path.Combine(_pasta, "Enderecos.sql")
        File.WriteAllText(ArquivoEnderecos, "UPDATE ProgramaFidelidadeAdministradora SET Ds_Url = 'http://127.0.0.1:" & PortaBeblue & "' WHERE Nm_ProgramaFidelidadeAdministradora = 'BEBLUE';" & vbLf &
            "UPDATE ParametroTerminalTEF SET Ds_CaminhoArquivosTerminalTEF = '" & PastaTerminais & "' WHERE Cd_PessoaUsuaria = 1;" & vbLf)
        _ambiente("PORT") = PortaLivre().ToString()
        _ambiente("FCGI_PORT") = PortaLivre().ToString()
        _ambiente("SQL_PORT") = PortaLivre().ToString()
        _ambiente("BEBLUE_PORT") = PortaBeblue.ToString()
        _ambiente("SQL_DB") = Path.Combine(_pasta, "BriviLio.db")
        _ambiente("SQL_CARGA") = Path.Combine(Raiz, "tests", "Web.Testes", "DadosDoTerminal.sql") & " " & ArquivoEnderecos
        _ambiente("SENHAUSUARIOSISTEMA") = SenhaUsuarioSistema

        If Iniciar() <> 0 Then
            Iniciar("stop")
            Throw New Exception("./start failed; see the logs in " & Path.Combine(Raiz, "001_BriviLioUIPosSitefSoftWareExpres", "run"))
        End If
        Cliente = New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri("http://127.0.0.1:" & _ambiente("PORT")),
            .Timeout = TimeSpan.FromMinutes(2)}
    End Sub

    Private Shared ReadOnly _portasDadas As New HashSet(Of Integer)

    ''' <summary>A free port, never one already handed out (the system may give a closed one again).</summary>
    Private Shared Function PortaLivre() As Integer
        Dim Porta As Integer
        Do
            Dim Escuta As New TcpListener(IPAddress.Loopback, 0)
            Escuta.Start()
            Porta = CType(Escuta.LocalEndpoint, IPEndPoint).Port
            Escuta.Stop()
        Loop Until _portasDadas.Add(Porta)
        Return Porta
    End Function

    Private Function Iniciar(Optional ByVal DsArgumento As String = "") As Integer
        Dim Inicio As New ProcessStartInfo("bash", """" & Path.Combine(Raiz, "start") & """ " & DsArgumento) With {.UseShellExecute = False, .WorkingDirectory = Raiz}
        For Each Item In _ambiente
            Inicio.EnvironmentVariables(Item.Key) = Item.Value
        Next
        Using Processo As Process = Process.Start(Inicio)
            If Not Processo.WaitForExit(CInt(TimeSpan.FromMinutes(5).TotalMilliseconds)) Then Processo.Kill() : Return -1
            Return Processo.ExitCode
        End Using
    End Function

    ''' <summary>The page as the terminal reads it: status, redirect (decoded) and text.</summary>
    Public Function Pedir(ByVal DsCaminho As String, Optional ByVal Formulario As Dictionary(Of String, String) = Nothing) As Resposta
        Dim Retorno As HttpResponseMessage
        If Formulario Is Nothing Then
            Retorno = Cliente.GetAsync(DsCaminho).Result
        Else
            Retorno = Cliente.PostAsync(DsCaminho, New FormUrlEncodedContent(Formulario)).Result
        End If
        Return New Resposta With {
            .Status = Retorno.StatusCode,
            .Destino = If(Retorno.Headers.Location Is Nothing, "", Uri.UnescapeDataString(Retorno.Headers.Location.OriginalString)),
            .Texto = WebUtility.HtmlDecode(Retorno.Content.ReadAsStringAsync().Result)}
    End Function

    ''' <summary>One value read from the app's database (the SQL Server stand-in).</summary>
    Public Function Consultar(ByVal DsComando As String) As Object
        Using Conexao As New SqlConnection("Data Source=127.0.0.1," & _ambiente("SQL_PORT") & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            Conexao.Open()
            Return New SqlCommand(DsComando, Conexao).ExecuteScalar()
        End Using
    End Function

    ''' <summary>What the Beblue stand-in did (sales, SMS codes, payments), as it logs it.</summary>
    Public Function LogBeblue() As String
        Return File.ReadAllText(Path.Combine(Raiz, "001_BriviLioUIPosSitefSoftWareExpres", "run", "beblue.log"))
    End Function

    ''' <summary>The code the Beblue stand-in "sent" by SMS to a CPF.</summary>
    Public Function CodigoSms(ByVal DsCpf As String) As String
        Dim Codigos = Regex.Matches(LogBeblue(), "SMS to CPF " & DsCpf & ": code (\d+)")
        Return Codigos(Codigos.Count - 1).Groups(1).Value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Cliente?.Dispose()
        Finally
            Iniciar("stop")
            Try
                Directory.Delete(_pasta, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub

End Class

Public Class Resposta
    Public Status As HttpStatusCode
    Public Destino As String
    Public Texto As String
End Class
