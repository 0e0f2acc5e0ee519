Public Class LogErrosTrace
    Public Shared Sub Escrever(ByVal NmArquivo As String, Optional ByVal Id As String = "", Optional AbriuConexao As Boolean = False _
                , Optional ByVal IniciaTransacao As Boolean = False, Optional ByVal ConfirmarTransacao As Boolean = False _
                , Optional DesfazerTransacao As Boolean = False, Optional ByVal FecharConexao As Boolean = False, Optional ByVal Observacao As String = "")

        'StackFrame(n) identifica o método n níveis acima na pilha de chamadas; GetMethod().Name traz o nome desse método
        Dim QualMetodo As New StackFrame(1)
        Dim QualMetodo2 As New StackFrame(2)
        Dim QualMetodo3 As New StackFrame(3)
        Dim QualMetodo4 As New StackFrame(4)

        Dim Local As String = NomeMetodo(QualMetodo) & " - " & NomeMetodo(QualMetodo2) & " - " & NomeMetodo(QualMetodo3) & " - " & NomeMetodo(QualMetodo4)

        Dim sbLog As New Text.StringBuilder
        'Não existindo o diretório que deseja gravar o log
        Dim DiretorioLog As String = "C:\Valor\" & NmArquivo
        If Not My.Computer.FileSystem.DirectoryExists(DiretorioLog) Then
            My.Computer.FileSystem.CreateDirectory(DiretorioLog)
        End If

        'Abre um arquivo para escrita, caso não exista será criado automaticamente.
        Dim arquivo As New IO.StreamWriter(DiretorioLog & "\" & "LogErrosTrace-" & Format(Now, "dd-MM-yyyy") & ".csv", True)

        'Montando a mensagem de Log
        '--------------------------
        '1 Data
        '2 Id
        '3 AbriuConexao
        '4 IniciaTransacao
        '5 ConfirmarTransacao
        '6 DesfazerTransacao
        '7 FecharConexao
        '8 Observacao
        '9 Local

        sbLog.Append(DateTime.Now.ToShortDateString & "  " & DateTime.Now.ToLongTimeString & " ; ")

        If Id <> String.Empty Then
            sbLog.Append(Id & " ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If AbriuConexao Then
            sbLog.Append("X ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If IniciaTransacao Then
            sbLog.Append("X ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If ConfirmarTransacao Then
            sbLog.Append("X ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If DesfazerTransacao Then
            sbLog.Append("X ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If FecharConexao Then
            sbLog.Append("X ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If Observacao <> String.Empty Then
            sbLog.Append(Observacao & " ; ")
        Else
            sbLog.Append("     ; ")
        End If

        If Local <> String.Empty Then
            sbLog.Append(Local & " ; ")
        Else
            sbLog.Append("     ; ")
        End If

        'Grava o log no arquivo.
        arquivo.WriteLine(sbLog.ToString)

        'Esvaze o buffer gravando efetivamente no arquivo.
        arquivo.Flush()

        'Fechando o arquivo para liberar
        'o acesso a outras aplicações.
        arquivo.Dispose()


        Dim DirectoryInfo As New IO.DirectoryInfo(DiretorioLog)
        Dim arquivos() As System.IO.FileInfo
        arquivos = DirectoryInfo.GetFiles()

        For Each Arc As System.IO.FileInfo In arquivos
            If DateDiff(DateInterval.Day, Arc.LastWriteTime, Now) > 4 Then
                My.Computer.FileSystem.DeleteFile(DiretorioLog & "\" & Arc.Name)
            End If
        Next

    End Sub

    Private Shared Function NomeMetodo(ByVal Quadro As StackFrame) As String
        Dim Metodo As Reflection.MethodBase = Quadro.GetMethod()
        If Metodo Is Nothing Then Return String.Empty
        Return Metodo.Name
    End Function
End Class
