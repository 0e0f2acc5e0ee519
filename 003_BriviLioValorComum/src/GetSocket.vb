Imports System.Net.Sockets
Imports System.Text
Imports System.Net

Public Class GetSocket
    ' Cria uma conexão de rede TCP/IP.
    Shared Private Function ConnectSocket(ByVal server As String, ByVal port As Integer) As Socket
        Dim s As Socket = Nothing
        Dim hostEntry As IPHostEntry = Nothing

        'Obtém host relacionado ao nome do servidor.
        hostEntry = Dns.GetHostEntry(server)

        ' Tenta uma conexão com o servidor para cada endereço retornado pelo DNS.
        For Each address As IPAddress In hostEntry.AddressList
            Dim endPoint As New IPEndPoint(address, port)
            Dim tempSocket As New Socket(endPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

            Try
                tempSocket.Connect(endPoint)
            Catch ex As SocketException
                tempSocket.Close()
                Continue For
            End Try

            If tempSocket.Connected Then
                s = tempSocket
                Exit For
            Else
                tempSocket.Close()
                Continue For
            End If
        Next

        Return s
    End Function

    ' Requisita a página HTML padrão do servidor da Web
    Shared Private Function SocketSendReceive(ByVal server As String, ByVal port As Integer) As String
        Dim request As String = "GET / HTTP/1.1" & vbCrLf & "Host: " & server & vbCrLf & "Connection: Close" & vbCrLf & vbCrLf
        Dim bytesSent As [Byte]() = Encoding.ASCII.GetBytes(request)
        Dim bytesReceived As Byte() = New [Byte](255) {}
        Dim bytes As Integer = 0
        Dim page As String = [String].Empty

        ' Cria um socket para conectar no servidor
        Using s As Socket = ConnectSocket(server, port)

            If s Is Nothing Then
                Return "Conexão falhou"
            End If

            ' Envia a requisição
            s.Send(bytesSent, bytesSent.Length, SocketFlags.None)

            ' Recebe a página em blocos de bytes enquanto o servidor envia
            page = "Página HTML padrão em " & server & ":" & vbCrLf

            Do
                bytes = s.Receive(bytesReceived, bytesReceived.Length, SocketFlags.None)
                page = page & Encoding.ASCII.GetString(bytesReceived, 0, bytes)
            Loop While bytes > 0
        End Using

        Return page
    End Function

    Public Shared Sub Main(ByVal args As String())
        Dim server As String
        Dim port As Integer = 80

        If args.Length = 0 Then
            ' Se nenhum servidor foi especificado, usamos o host local.
            server = Dns.GetHostName()
        Else
            server = args(0)
        End If

        ' Deixa o servidor responder e imprime o texto no console.
        Dim output As String = SocketSendReceive(server, port)
        Console.WriteLine(output)
    End Sub
End Class
