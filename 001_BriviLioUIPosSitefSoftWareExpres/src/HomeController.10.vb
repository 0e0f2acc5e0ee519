' Holds two private file helpers for the controller. One deletes a file only when it exists. The
' other reports whether a directory holds a file named after a TEF terminal identifier plus
' ".txt", and creates the directory first if it is missing.
Imports System.IO
Imports System.Web.Mvc
Imports System.Xml.Serialization


Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller

    Private Sub DeletarArquivoDeconfiguracao(ByVal DsCaminhoArquivo As String)
        If My.Computer.FileSystem.FileExists(DsCaminhoArquivo) Then
            My.Computer.FileSystem.DeleteFile(DsCaminhoArquivo)
        End If
    End Sub

    Private Function VerificaSeExisteArquivoPendentes(ByVal NmDiretorio As String, ByVal DsIdentificadorTerminalTEF As String) As Boolean
        VerificaSeExisteArquivoPendentes = False

        Dim dirInfo As New IO.DirectoryInfo(NmDiretorio)

        ' Creating a missing directory first lets GetFiles below run without failing; a new, empty
        ' directory gives False.
        If Not My.Computer.FileSystem.DirectoryExists(NmDiretorio) Then
            My.Computer.FileSystem.CreateDirectory(NmDiretorio)
        End If
        For Each infoArquivo In dirInfo.GetFiles()
            ' The match is exact and case-sensitive, so "T01" matches "T01.txt" but not "t01.TXT".
            If infoArquivo.Name = DsIdentificadorTerminalTEF & ".txt" Then
                VerificaSeExisteArquivoPendentes = True

                Exit For
            End If
        Next

    End Function


End Class
