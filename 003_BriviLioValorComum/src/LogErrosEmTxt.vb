''' <summary>
''' Appends formatted message or error entries to daily text log files, then prunes old files from
''' the same folder. Each routine creates its target folder if needed and opens a file named with
''' the current date in dd-MM-yyyy form. The file is opened in append mode, so one file collects all
''' of a day's entries. Each entry is a block framed by separator lines holding the date, the time,
''' the message and, when an exception is given, its Source and StackTrace. After closing the file,
''' each routine deletes any file in its folder older than a day threshold: four days for the first
''' and third routines, six for the second. The overload that takes a client id also sends the entry
''' to Serilog before touching the disk.
''' </summary>
Public Class LogErrosEmTxt
    Public Shared Sub Escrever(ByVal NmArquivo As String, ByVal Mensagem As String, ByVal ex As Exception)

        Dim sbLog As New Text.StringBuilder

        'Não existindo o diretório que deseja gravar o log
        Dim DiretorioLog As String = "C:\Valor\" & NmArquivo
        ' NmArquivo names a subfolder under C:\Valor, not a file, and CreateDirectory also builds
        ' any missing parent folders, so the first call on a machine can create C:\Valor itself.
        If Not My.Computer.FileSystem.DirectoryExists(DiretorioLog) Then

            My.Computer.FileSystem.CreateDirectory(DiretorioLog)
        End If

        'Abre um arquivo para escrita, caso não exista será criado automaticamente.
        Dim arquivo As New IO.StreamWriter(DiretorioLog & "\" & "LogValor5-" & Format(Now, "dd-MM-yyyy") & ".txt", True)

        ' The block begins and ends with an empty line and WriteLine adds one more, so entries in
        ' the day's file are separated by blank lines.
        sbLog.AppendLine("")
        sbLog.AppendLine("====================================================================================================================")
        ' The header date follows the machine's culture through ToShortDateString, while the file
        ' name always uses dd-MM-yyyy, so the two can be written differently.
        sbLog.AppendLine(String.Format("Data        : {0}", DateTime.Now.ToShortDateString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Hora        : {0}", DateTime.Now.ToLongTimeString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("{0}", Mensagem))
        ' Without an exception only the message is written; StackTrace is Nothing for an exception
        ' that was created but never thrown, and String.Format renders that as empty text.
        If ex IsNot Nothing Then
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Origem      : {0}", ex.Source))
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Rastreamento: {0}", ex.StackTrace))
        End If
        sbLog.AppendLine("====================================================================================================================")
        sbLog.AppendLine("")

        'Grava o log no arquivo.
        arquivo.WriteLine(sbLog.ToString)

        'Esvaze o buffer gravando efetivamente no arquivo.
        arquivo.Flush()

        'Fechando o arquivo para liberar
        'o acesso a outras aplicações.
        arquivo.Dispose()

        ' Pruning runs after the writer is disposed, so the entry just written has a current
        ' LastWriteTime and is never removed in the same call.
        Dim DirectoryInfo As New IO.DirectoryInfo(DiretorioLog)
        Dim arquivos() As System.IO.FileInfo
        arquivos = DirectoryInfo.GetFiles()

        ' Every file in the folder is checked, whatever its name, so any other file kept there is
        ' pruned too. For example, a file last written 5 days ago gives DateDiff 5, which is above
        ' 4, and is deleted; a file from 4 days ago is kept.
        For Each Arc As System.IO.FileInfo In arquivos
            If DateDiff(DateInterval.Day, Arc.LastWriteTime, Now) > 4 Then
                My.Computer.FileSystem.DeleteFile(DiretorioLog & "\" & Arc.Name)
            End If
        Next
    End Sub

    Public Shared Sub Escrever(ByVal NmDirectorio As String, ByVal NmArquivo As String, ByVal Mensagem As String, ex As Exception, IdCliente As Integer)

        ' Serilog is called first, so the structured entry is emitted even if the folder or file
        ' steps below throw. The @ in {@Dados} makes Serilog capture the Template's client id,
        ' machine name and message as a structure rather than as its ToString text.
        Serilog.Log.Error(Of SLog.Template)(ex, "{@Dados}", New SLog.Template() With {.IdCliente = IdCliente, .NmComputador = My.Computer.Name, .Mensagem = Mensagem})

        Dim sbLog As New Text.StringBuilder

        'Não existindo o diretório que deseja gravar o log
        Dim DiretorioLog As String = NmDirectorio & "\" & NmArquivo
        ' Here the base folder comes from the caller, so the log lands in NmDirectorio\NmArquivo.
        If Not My.Computer.FileSystem.DirectoryExists(DiretorioLog) Then

            My.Computer.FileSystem.CreateDirectory(DiretorioLog)
        End If

        'Abre um arquivo para escrita, caso não exista será criado automaticamente.
        Dim arquivo As New IO.StreamWriter(DiretorioLog & "\" & "Log-" & Format(Now, "dd-MM-yyyy") & ".txt", True)

        sbLog.AppendLine("")
        sbLog.AppendLine("====================================================================================================================")
        sbLog.AppendLine(String.Format("Data        : {0}", DateTime.Now.ToShortDateString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Hora        : {0}", DateTime.Now.ToLongTimeString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("{0}", Mensagem))
        If ex IsNot Nothing Then
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Origem      : {0}", ex.Source))
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Rastreamento: {0}", ex.StackTrace))
        End If
        sbLog.AppendLine("====================================================================================================================")
        sbLog.AppendLine("")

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
            ' This overload keeps files longer: a file 6 days old stays, and one 7 days old is
            ' deleted.
            If DateDiff(DateInterval.Day, Arc.LastWriteTime, Now) > 6 Then
                My.Computer.FileSystem.DeleteFile(DiretorioLog & "\" & Arc.Name)
            End If
        Next
    End Sub

    Public Shared Sub EscreverLog(ByVal DsCaminhoComNmArquivo As String, ByVal Mensagem As String, ByVal ex As Exception)

        Dim sbLog As New Text.StringBuilder

        'Não existindo o diretório que deseja gravar o log
        Dim DiretorioLog As String = DsCaminhoComNmArquivo
        ' The same path serves as the folder to create and as the prefix of the file name. Callers
        ' should end it with a backslash when the file must sit inside this folder, because the
        ' date and .txt are appended with no separator.
        If Not My.Computer.FileSystem.DirectoryExists(DiretorioLog) Then

            My.Computer.FileSystem.CreateDirectory(DiretorioLog)
        End If

        'Abre um arquivo para escrita, caso não exista será criado automaticamente.
        Dim arquivo As New IO.StreamWriter(DiretorioLog & Format(Now, "dd-MM-yyyy") & ".txt", True)

        sbLog.AppendLine("")
        sbLog.AppendLine("====================================================================================================================")
        sbLog.AppendLine(String.Format("Data        : {0}", DateTime.Now.ToShortDateString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Hora        : {0}", DateTime.Now.ToLongTimeString))
        sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("{0}", Mensagem))
        If ex IsNot Nothing Then
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Origem      : {0}", ex.Source))
            sbLog.AppendLine("--------------------------------------------------------------------------------------------------------------------")
            sbLog.AppendLine(String.Format("Rastreamento: {0}", ex.StackTrace))
        End If
        sbLog.AppendLine("====================================================================================================================")
        sbLog.AppendLine("")

        'Grava o log no arquivo.
        arquivo.WriteLine(sbLog.ToString)

        'Esvaze o buffer gravando efetivamente no arquivo.
        arquivo.Flush()

        'Fechando o arquivo para liberar
        'o acesso a outras aplicações.
        arquivo.Dispose()

        ' Pruning scans DiretorioLog itself, the folder created above.
        Dim DirectoryInfo As New IO.DirectoryInfo(DiretorioLog)
        Dim arquivos() As System.IO.FileInfo
        arquivos = DirectoryInfo.GetFiles()

        For Each Arc As System.IO.FileInfo In arquivos
            ' This uses the same four-day window as the first overload.
            If DateDiff(DateInterval.Day, Arc.LastWriteTime, Now) > 4 Then
                My.Computer.FileSystem.DeleteFile(DiretorioLog & "\" & Arc.Name)
            End If
        Next
    End Sub

End Class
