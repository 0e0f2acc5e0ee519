' Appends framed text entries to log files and moves a named file between folders. Escrever writes
' to a day-named file inside a subfolder and then prunes that subfolder of files that were last
' written more than four days ago. EscreverArquivo appends to a fixed caller-named file without
' pruning. MoverArquivo relocates one file, matched by its exact name.
Imports System.Text

Public Class LogEventoTxt

    Public Shared Sub Escrever(ByVal NmDirectorio As String, ByVal NmArquivo As String, ByVal Mensagem As String)
        Dim mensage As New StringBuilder
        ' NmArquivo is used as a subfolder name here, not as a file name; the log file name is
        ' built below.
        Dim caminho = NmDirectorio & "\" & NmArquivo

        If My.Computer.FileSystem.DirectoryExists(caminho) = False Then
            My.Computer.FileSystem.CreateDirectory(caminho)
        End If

        ' There is one file per day, named "Log-" plus the day-month-year. Append mode makes every
        ' call on the same day add to that file.
        Dim arquivo As New System.IO.StreamWriter(caminho & "\Log-" & Format(Now, "dd-MM-yyyy") & ".txt", True)

        mensage.AppendLine("====================================================================================================================")
        mensage.AppendLine(String.Format("{0}", Mensagem))
        mensage.AppendLine("====================================================================================================================")
        mensage.AppendLine("")
        arquivo.WriteLine(mensage.ToString)

        arquivo.Flush()
        arquivo.Dispose()

        Dim dir As System.IO.DirectoryInfo
        Dim arq As System.IO.FileInfo()
        Dim arquivos As System.IO.FileInfo
        dir = New System.IO.DirectoryInfo(caminho)
        arq = dir.GetFiles
        For Each arquivos In arq
            ' DateDiff counts calendar-day boundaries, so a file last written on day 1 is deleted
            ' from day 6 onward. Every file in the folder is checked, not only the "Log-" files.
            If DateDiff(DateInterval.Day, arquivos.LastWriteTime, Now) > 4 Then
                My.Computer.FileSystem.DeleteFile(caminho & "\" & arquivos.Name)
            End If
        Next
    End Sub

    Public Shared Sub EscreverArquivo(ByVal NmDirectorio As String, ByVal NmArquivo As String, ByVal Mensagem As String)
        Dim mensage As New StringBuilder
        Dim caminho = NmDirectorio

        If My.Computer.FileSystem.DirectoryExists(caminho) = False Then
            My.Computer.FileSystem.CreateDirectory(caminho)
        End If

        ' ".txt" is appended here, so NmArquivo is passed without an extension.
        Dim arquivo As New System.IO.StreamWriter(caminho & "\" & NmArquivo & ".txt", True)

        mensage.AppendLine("====================================================================================================================")
        mensage.AppendLine(String.Format("{0}", Mensagem))
        mensage.AppendLine("====================================================================================================================")
        mensage.AppendLine("")
        arquivo.WriteLine(mensage.ToString)

        arquivo.Flush()
        arquivo.Dispose()
    End Sub

    Public Shared Sub MoverArquivo(ByVal NmDirectorioOringem As String, ByVal NmDirectorioDestino As String, ByVal NmArquivo As String)

        ' The destination is created even when the source folder is missing and nothing gets
        ' moved.
        If My.Computer.FileSystem.DirectoryExists(NmDirectorioDestino) = False Then
            My.Computer.FileSystem.CreateDirectory(NmDirectorioDestino)
        End If

        If My.Computer.FileSystem.DirectoryExists(NmDirectorioOringem) = False Then
            Exit Sub
        End If

        Dim dir As System.IO.DirectoryInfo
        Dim arq As System.IO.FileInfo()
        Dim arquivos As System.IO.FileInfo
        dir = New System.IO.DirectoryInfo(NmDirectorioOringem)
        arq = dir.GetFiles
        For Each arquivos In arq
            ' The name must match exactly, including case. MoveFile throws if a file with the same
            ' name already exists at the destination.
            If arquivos.Name = NmArquivo Then
                My.Computer.FileSystem.MoveFile(arquivos.FullName, NmDirectorioDestino & "\" & arquivos.Name)
            End If

        Next
    End Sub
End Class
