Imports System.IO
Imports System.Net

''' <summary>
''' The SEFAZ stand-in (stubs/Sefaz) started for a test on a loopback port, as ./start starts it;
''' Dispose stops it. Linked into the test projects whose services it plays.
''' </summary>
Public NotInheritable Class SefazDeTeste
    Implements IDisposable

    Private ReadOnly _processo As Process
    Public ReadOnly Porta As Integer

    ''' <summary>
    ''' Porta 0 takes a free port. When the port is taken by a stand-in another test run started,
    ''' that one answers instead.
    ''' </summary>
    Public Sub New(Optional ByVal Porta As Integer = 0)
        If Porta = 0 Then
            Dim livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
            livre.Start()
            Porta = CType(livre.LocalEndpoint, IPEndPoint).Port
            livre.Stop()
        End If
        Me.Porta = Porta
        Dim raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(raiz.FullName, "BriviLio.sln"))
            raiz = raiz.Parent
        Loop
        _processo = Process.Start(New ProcessStartInfo("dotnet", "stubs/Sefaz/bin/Debug/net10.0/Sefaz.dll --port " & Porta) With {
            .WorkingDirectory = raiz.FullName, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Do
            Dim linha As String = _processo.StandardOutput.ReadLine()
            If linha Is Nothing Then
                If Not _processo.StandardError.ReadToEnd().Contains("in use") Then Throw New Exception("O stand-in da SEFAZ não iniciou na porta " & Porta)
                Return
            End If
            If linha.Contains("listening") Then
                Task.Run(Sub() _processo.StandardOutput.ReadToEnd())
                Task.Run(Sub() _processo.StandardError.ReadToEnd())
                Return
            End If
        Loop
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & Porta & "/"
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _processo.HasExited Then _processo.Kill()
        _processo.Dispose()
    End Sub

End Class
