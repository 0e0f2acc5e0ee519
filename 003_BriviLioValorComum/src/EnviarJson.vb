' Sends one HTTP request with an optional api-key header and a JSON body, waits on it
' synchronously, and turns a 200 or 201 reply into an object of the requested type. The caller
' picks the verb by its string name. When the program name is "PostoAki", the body is built with
' JavaScriptSerializer and the reply can be read as a list or as a single object. Other names use
' Json.NET for both directions. Any other status is logged through LogErrosEmTxt and raised as an
' exception that carries the status code and the reply body.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Public Class EnviarJson

    ''' <summary>
    ''' The generic t only sets the deserialization target; the result is returned as Object, so
    ''' callers must cast it to t or to List(Of t) depending on IcRetornoList.
    ''' </summary>
    Function Enviar(Of t)(data As Object, Metodo As String, apiKey As String, Url As String, DsCaminho As String, IdCliente As Integer, NmProgramaFidelidadeAdministradora As String, IcRetornoList As Boolean) As Object
        Try
            ' Starts as an empty message so the Finally block has something to dispose even if the
            ' request throws before a reply is assigned.
            Dim response As New HttpResponseMessage()
            Dim jsonString As String = String.Empty
            Try
                Using httpClient As HttpClient = New HttpClient()
                If String.IsNullOrEmpty(apiKey) = False Then
                    httpClient.DefaultRequestHeaders.Add("api-key", apiKey)
                End If

                ' The body is built for every verb, but only POST and PUT send it; GET and DELETE
                ' ignore it.
                Dim content As StringContent = Nothing
                If NmProgramaFidelidadeAdministradora = "PostoAki" Then
                    Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
                    'Serialize/Stringify your data
                    content = New StringContent(serializer.Serialize(data), System.Text.Encoding.UTF8, "application/json")
                    content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

                Else
                    content = New StringContent(JsonConvert.SerializeObject(data), System.Text.Encoding.UTF8, "application/json")
                End If

                ' The match is case-sensitive, so "get" falls to Case Else and throws.
                Select Case Metodo
                    Case "GET"
                        response = httpClient.GetAsync(Url).Result
                    Case "POST"

                        response = httpClient.PostAsync(Url, content).Result
                    Case "PUT"

                        response = httpClient.PutAsync(Url, content).Result
                    Case "DELETE"

                        response = httpClient.DeleteAsync(Url).Result
                    Case Else
                        Throw New Exception("O metodo " & Metodo & " nao foi implementado")
                End Select
                If NmProgramaFidelidadeAdministradora = "PostoAki" Then
                    If response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.Created Then
                        If IcRetornoList Then
                            Return JsonConvert.DeserializeObject(Of List(Of t))(response.Content.ReadAsStringAsync().Result)
                        Else
                            ' Trim removes every leading and trailing bracket character, so a
                            ' one-element array such as [{"a":1}] becomes {"a":1}. Only a
                            ' single-element array reduces to one object this way.
                            Return JsonConvert.DeserializeObject(Of t)(response.Content.ReadAsStringAsync().Result.Trim(New Char() {CChar("["), CChar("]")}))

                        End If
                    Else
                        ' On this branch the log receives the reply body; the other branch logs
                        ' the verb and URI instead.
                        If response.RequestMessage IsNot Nothing Then
                            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "PostoAki", response.Content.ReadAsStringAsync().Result, Nothing, IdCliente)
                        End If
                        ' The exception text combines the numeric status and the raw body, for
                        ' example "Status do retorno: 404,Mensagem : " followed by the server
                        ' text.
                        Throw New Exception("Status do retorno: " & Integer.Parse(CStr(response.StatusCode)).ToString & ",Mensagem : " & response.Content.ReadAsStringAsync().Result)
                    End If
                Else
                    If response.StatusCode = HttpStatusCode.OK OrElse response.StatusCode = HttpStatusCode.Created Then
                        Return JsonConvert.DeserializeObject(Of t)(response.Content.ReadAsStringAsync().Result)
                    Else
                        If response.RequestMessage IsNot Nothing Then
                            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "BeBlue", response.RequestMessage.Method.ToString & " " & CStr(response.RequestMessage.RequestUri?.ToString), Nothing, IdCliente)
                        End If
                        Throw New Exception("Status do retorno: " & Integer.Parse(CStr(response.StatusCode)).ToString & ",Mensagem : " & response.Content.ReadAsStringAsync().Result)
                    End If
                End If
                End Using
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs after any Return has already deserialized the content, so disposing here
                ' does not affect the returned object.
                response.Dispose()
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
