' Handles the file side of the POS SiTef flow for HomeController and also checks an operator's
' password. Transaction records are written as key=value text files in folders under
' ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF\POS. Pending files in EmProcessamento are
' later moved, by transaction number, into ProcessamentoConcluido, AquivoComErro or Cancelada.
' BeBlue loyalty payloads are stored as JSON, and return files are moved into
' ProcessamentoConcluidoAcumulo; a cleanup routine deletes files older than seven days. Most
' methods catch exceptions and log them with Log.LogErros.Escrever, so callers see a failure only
' as a False return. VerificarSenha fills UsuarioVO and Contexto when the password matches.
Imports System.IO
Imports System.Web
Imports System.Web.Http
Imports System.Web.Mvc
Imports System.Xml.Serialization
Imports System.Text
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Seguranca
Imports Newtonsoft.Json

Partial Public Class HomeController
    Inherits System.Web.Mvc.Controller

#Region "Declarações"
#End Region

#Region "Método"

    ''' <summary>
    ''' Writes one confirmed transaction as key=value lines to
    ''' EmProcessamento\&lt;COMP_CUPOM_FISCAL&gt;.txt. The Remover functions below look that file up
    ''' as &lt;NoTransacaoTEF&gt;.txt, so the cupom value given here must equal that number for the
    ''' file to be moved on later.
    ''' </summary>
    Private Sub SalvarArquivoDeTransacaoConfirmada(ByVal EMPRESA As String, ByVal TIPO_TRN As String, ByVal MOD_TRN As String, ByVal TERMINAL As String, ByVal COD_CLIENTE As String, ByVal CODRESP As String,
                                              ByVal CODTRANS As String, ByVal VALOR As String, ByVal REDE_AUT As String, ByVal BANDEIRA As String,
                                              ByVal NUM_PARC As String, ByVal TIPO_PARC As String, ByVal NSU_SITEF As String, ByVal NSU_SITEF_RECARGA As String,
                                              ByVal NSU_HOST As String, ByVal NSU_HOST_RECARGA As String, ByVal NSU_HOST_DIGITADO As String, ByVal COD_AUTORIZACAO As String, ByVal VLTROCO As String,
                                              ByVal COMP_CUPOM_FISCAL As String, ByVal COMP_DATA_FISCAL As String, ByVal COMP_HORA_FISCAL As String,
                                              ByVal DATAHORA_SITEF As String, ByVal PAN_CARTAO_MASCARADO As String, ByVal VENCIMENTO_CARTAO As String, ByVal NOME_PORTADOR As String,
                                              ByVal SUB_NOME_FANTASIA As String, ByVal REENVIO As String, ByVal CAMPO_BIN_CARTAO As String)
        ' Any failure, such as a bad path or a locked file, is only logged; because this is a Sub,
        ' the caller gets no signal that the write failed.
        Try
            Dim fic As StringBuilder = New StringBuilder()
            ' The folder is created on demand, so the first transaction on a fresh base path still
            ' gets written.
            Dim NmDiretorio As String = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\EmProcessamento"
            If Not My.Computer.FileSystem.DirectoryExists(NmDiretorio) Then My.Computer.FileSystem.CreateDirectory(NmDiretorio)

            fic.Append("EMPRESA =").Append(EMPRESA)
            fic.AppendLine()
            fic.Append("TIPO_TRN =").Append(TIPO_TRN)
            fic.AppendLine()
            fic.Append("MOD_TRN =").Append(MOD_TRN)
            fic.AppendLine()
            fic.Append("TERMINAL =").Append(TERMINAL)
            fic.AppendLine()
            fic.Append("COD_CLIENTE =").Append(COD_CLIENTE)
            fic.AppendLine()
            fic.Append("CODRESP =").Append(CODRESP)
            fic.AppendLine()
            fic.Append("CODTRANS =").Append(CODTRANS)
            fic.AppendLine()
            fic.Append("VALOR =").Append(VALOR)
            fic.AppendLine()
            fic.Append("REDE_AUT =").Append(REDE_AUT)
            fic.AppendLine()
            fic.Append("BANDEIRA =").Append(BANDEIRA)
            fic.AppendLine()
            fic.Append("NUM_PARC =").Append(NUM_PARC)
            fic.AppendLine()
            fic.Append("TIPO_PARC =").Append(TIPO_PARC)
            fic.AppendLine()
            fic.Append("NSU_SITEF =").Append(NSU_SITEF)
            fic.AppendLine()
            fic.Append("NSU_SITEF_RECARGA =").Append(NSU_SITEF_RECARGA)
            fic.AppendLine()
            fic.Append("NSU_HOST =").Append(NSU_HOST)
            fic.AppendLine()
            fic.Append("NSU_HOST_RECARGA =").Append(NSU_HOST_RECARGA)
            fic.AppendLine()
            fic.Append("NSU_HOST_DIGITADO =").Append(NSU_HOST_DIGITADO)
            fic.AppendLine()
            fic.Append("COD_AUTORIZACAO =").Append(COD_AUTORIZACAO)
            fic.AppendLine()
            fic.Append("VLTROCO =").Append(VLTROCO)
            fic.AppendLine()
            fic.Append("COMP_CUPOM_FISCAL =").Append(COMP_CUPOM_FISCAL)
            fic.AppendLine()
            ' Unlike the other keys, this one writes a space after the equals sign, so any reader
            ' of these files sees a leading space in this value.
            fic.Append("COMP_DATA_FISCAL = ").Append(COMP_DATA_FISCAL)
            fic.AppendLine()
            fic.Append("COMP_HORA_FISCAL =").Append(COMP_HORA_FISCAL)
            fic.AppendLine()
            fic.Append("DATAHORA_SITEF =").Append(DATAHORA_SITEF)
            fic.AppendLine()
            fic.Append("PAN_CARTAO_MASCARADO =").Append(PAN_CARTAO_MASCARADO)
            fic.AppendLine()
            fic.Append("VENCIMENTO_CARTAO =").Append(VENCIMENTO_CARTAO)
            fic.AppendLine()
            fic.Append("NOME_PORTADOR =").Append(NOME_PORTADOR)
            fic.AppendLine()
            ' The last field gets no AppendLine; WriteLine below supplies the line break that ends
            ' the record.
            fic.Append("CAMPO_BIN_CARTAO =").Append(CAMPO_BIN_CARTAO)
            ' The file is opened in append mode, so calling again with the same cupom number adds
            ' a second block to the same file instead of replacing it. For example, two calls for
            ' cupom 1234 leave EmProcessamento\1234.txt holding two records.
            Using writer As New StreamWriter(NmDiretorio & "\" & COMP_CUPOM_FISCAL & ".txt", True)
                writer.WriteLine(fic.ToString())
                writer.Flush()
            End Using
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same record layout as the confirmed version, but writes straight into the Cancelada
    ''' folder, which is also where RemoverArquivoDeTransacaoCancelada moves pending files.
    ''' </summary>
    Private Sub SalvarArquivoDeTransacaoCancelada(ByVal EMPRESA As String, ByVal TIPO_TRN As String, ByVal MOD_TRN As String, ByVal TERMINAL As String, ByVal COD_CLIENTE As String, ByVal CODRESP As String,
                                              ByVal CODTRANS As String, ByVal VALOR As String, ByVal REDE_AUT As String, ByVal BANDEIRA As String,
                                              ByVal NUM_PARC As String, ByVal TIPO_PARC As String, ByVal NSU_SITEF As String, ByVal NSU_SITEF_RECARGA As String,
                                              ByVal NSU_HOST As String, ByVal NSU_HOST_RECARGA As String, ByVal NSU_HOST_DIGITADO As String, ByVal COD_AUTORIZACAO As String, ByVal VLTROCO As String,
                                              ByVal COMP_CUPOM_FISCAL As String, ByVal COMP_DATA_FISCAL As String, ByVal COMP_HORA_FISCAL As String,
                                              ByVal DATAHORA_SITEF As String, ByVal PAN_CARTAO_MASCARADO As String, ByVal VENCIMENTO_CARTAO As String, ByVal NOME_PORTADOR As String,
                                              ByVal SUB_NOME_FANTASIA As String, ByVal REENVIO As String, ByVal CAMPO_BIN_CARTAO As String)
        Try
            Dim fic As StringBuilder = New StringBuilder()
            Dim NmDiretorio As String = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\Cancelada"
            If Not My.Computer.FileSystem.DirectoryExists(NmDiretorio) Then My.Computer.FileSystem.CreateDirectory(NmDiretorio)

            fic.Append("EMPRESA =").Append(EMPRESA)
            fic.AppendLine()
            fic.Append("TIPO_TRN =").Append(TIPO_TRN)
            fic.AppendLine()
            fic.Append("MOD_TRN =").Append(MOD_TRN)
            fic.AppendLine()
            fic.Append("TERMINAL =").Append(TERMINAL)
            fic.AppendLine()
            fic.Append("COD_CLIENTE =").Append(COD_CLIENTE)
            fic.AppendLine()
            fic.Append("CODRESP =").Append(CODRESP)
            fic.AppendLine()
            fic.Append("CODTRANS =").Append(CODTRANS)
            fic.AppendLine()
            fic.Append("VALOR =").Append(VALOR)
            fic.AppendLine()
            fic.Append("REDE_AUT =").Append(REDE_AUT)
            fic.AppendLine()
            fic.Append("BANDEIRA =").Append(BANDEIRA)
            fic.AppendLine()
            fic.Append("NUM_PARC =").Append(NUM_PARC)
            fic.AppendLine()
            fic.Append("TIPO_PARC =").Append(TIPO_PARC)
            fic.AppendLine()
            fic.Append("NSU_SITEF =").Append(NSU_SITEF)
            fic.AppendLine()
            fic.Append("NSU_SITEF_RECARGA =").Append(NSU_SITEF_RECARGA)
            fic.AppendLine()
            fic.Append("NSU_HOST =").Append(NSU_HOST)
            fic.AppendLine()
            fic.Append("NSU_HOST_RECARGA =").Append(NSU_HOST_RECARGA)
            fic.AppendLine()
            fic.Append("NSU_HOST_DIGITADO =").Append(NSU_HOST_DIGITADO)
            fic.AppendLine()
            fic.Append("COD_AUTORIZACAO =").Append(COD_AUTORIZACAO)
            fic.AppendLine()
            fic.Append("VLTROCO =").Append(VLTROCO)
            fic.AppendLine()
            fic.Append("COMP_CUPOM_FISCAL =").Append(COMP_CUPOM_FISCAL)
            fic.AppendLine()
            fic.Append("COMP_DATA_FISCAL = ").Append(COMP_DATA_FISCAL)
            fic.AppendLine()
            fic.Append("COMP_HORA_FISCAL =").Append(COMP_HORA_FISCAL)
            fic.AppendLine()
            fic.Append("DATAHORA_SITEF =").Append(DATAHORA_SITEF)
            fic.AppendLine()
            fic.Append("PAN_CARTAO_MASCARADO =").Append(PAN_CARTAO_MASCARADO)
            fic.AppendLine()
            fic.Append("VENCIMENTO_CARTAO =").Append(VENCIMENTO_CARTAO)
            fic.AppendLine()
            fic.Append("NOME_PORTADOR =").Append(NOME_PORTADOR)
            fic.AppendLine()
            fic.Append("CAMPO_BIN_CARTAO =").Append(CAMPO_BIN_CARTAO)
            ' The write appends. If RemoverArquivoDeTransacaoCancelada later finds
            ' Cancelada\<n>.txt already present, it deletes the EmProcessamento copy instead of
            ' moving it.
            Using writer As New StreamWriter(NmDiretorio & "\" & COMP_CUPOM_FISCAL & ".txt", True)
                writer.WriteLine(fic.ToString())
                writer.Flush()
            End Using
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a BeBlue loyalty payload as JSON in a text file named after
    ''' CdAcumuloFidelidadeAdministradora. Request objects (BeBlue, Payment, Info) go to POS\BeBlue.
    ''' A return object goes to POS\BeBlueRetorno and is then moved to
    ''' POS\ProcessamentoConcluidoAcumulo.
    ''' </summary>
    Private Sub SalvarArquivoDeAcumoloBeBlue(ByVal DsIdentificadorTerminalTEF As String, ByVal BeBlue As Beblue, ByVal Payment As Payment, ByVal Info As Info, ByVal BeBlueRetorno As BeblueRetorno, ByVal CdAcumuloFidelidadeAdministradora As String)
        Dim fic As StringBuilder = New StringBuilder()
        Dim NmDiretorio As String = String.Empty
        Dim NmArquivo As String = String.Empty

        Try

            ' Any one of the three request objects selects the BeBlue folder; the return folder is
            ' chosen only when all three are Nothing.
            If (Not BeBlue Is Nothing OrElse Not Payment Is Nothing) OrElse Not Info Is Nothing Then
                NmDiretorio = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlue"
            ElseIf Not BeBlueRetorno Is Nothing Then
                NmDiretorio = ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno"
            End If

            If Not My.Computer.FileSystem.DirectoryExists(NmDiretorio) Then
                My.Computer.FileSystem.CreateDirectory(NmDiretorio)
            Else

                ' When the folder already exists and no return object is given, an earlier file
                ' for this accumulation code is deleted so the append below starts a fresh file.
                ' The loop only lets the check run when the BeBlue folder holds at least one file;
                ' the check itself does not use the enumerated file.
                If BeBlueRetorno Is Nothing Then
                    Dim di1 As New DirectoryInfo(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlue")
                    Dim diar1() As FileInfo = di1.GetFiles()
                    Dim dra As FileInfo

                    For Each dra In diar1
                        If My.Computer.FileSystem.FileExists(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlue\" & CdAcumuloFidelidadeAdministradora & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlue\" & CdAcumuloFidelidadeAdministradora & ".txt")
                            Exit For
                        End If
                    Next
                End If
            End If

            Dim StConteudoVendaCreditoBeBlue As String = String.Empty
            ' When several objects are given, only one is serialized, in this priority: BeBlue,
            ' then Payment, then Info, then BeBlueRetorno.
            If Not BeBlue Is Nothing Then
                StConteudoVendaCreditoBeBlue = JsonConvert.SerializeObject(BeBlue)
            ElseIf Not Payment Is Nothing Then
                StConteudoVendaCreditoBeBlue = JsonConvert.SerializeObject(Payment)
            ElseIf Not Info Is Nothing Then
                StConteudoVendaCreditoBeBlue = JsonConvert.SerializeObject(Info)
            ElseIf Not BeBlueRetorno Is Nothing Then
                StConteudoVendaCreditoBeBlue = JsonConvert.SerializeObject(BeBlueRetorno)
            End If

            ' The file is opened in append mode. For requests, the earlier delete leaves one JSON
            ' line per file, while return files can gather several lines until they are moved.
            Using writer As StreamWriter = New StreamWriter(NmDiretorio & "\" & CdAcumuloFidelidadeAdministradora & ".txt", True)
                writer.WriteLine(StConteudoVendaCreditoBeBlue)
                writer.Flush()
            End Using

            ' The move below reads from BeBlueRetorno, which is where the JSON above was written
            ' only when all three request objects were Nothing.
            If Not BeBlueRetorno Is Nothing Then

                If Not My.Computer.FileSystem.DirectoryExists(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluidoAcumulo") Then
                    My.Computer.FileSystem.CreateDirectory(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluidoAcumulo")
                End If
                Dim di1 As New DirectoryInfo(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno")
                Dim diar1() As FileInfo = di1.GetFiles()
                Dim dra As FileInfo

                ' The body runs at most once because of Exit For, and only when BeBlueRetorno
                ' holds any file. Any existing destination file is deleted first, because MoveFile
                ' fails when the target already exists.
                For Each dra In diar1
                    If My.Computer.FileSystem.FileExists(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora & ".txt")
                    End If
                    My.Computer.FileSystem.MoveFile(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\BeBlueRetorno\" & CdAcumuloFidelidadeAdministradora & ".txt", ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF & "\POS\ProcessamentoConcluidoAcumulo\" & CdAcumuloFidelidadeAdministradora & ".txt")
                    Exit For
                Next

            End If

        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when NmDiretorio holds a file named exactly
    ''' &lt;DsIdentificadorTerminalTEF&gt;.txt, and creates the folder if it is missing. Any
    ''' exception is logged and gives False.
    ''' </summary>
    Private Function VerificaSeExisteArquivoPendente(ByVal NmDiretorio As String, ByVal DsIdentificadorTerminalTEF As String) As Boolean
        VerificaSeExisteArquivoPendente = False
        Try

            ' DirectoryInfo only stores the path, so it can be built before the folder exists;
            ' GetFiles is called after the folder has been created.
            Dim dir As New DirectoryInfo(NmDiretorio)
            If Not My.Computer.FileSystem.DirectoryExists(NmDiretorio) Then
                My.Computer.FileSystem.CreateDirectory(NmDiretorio)
            End If

            Dim dira As FileInfo() = dir.GetFiles()
            Dim dra As FileInfo
            For Each dra In dira
                If dra.Name = DsIdentificadorTerminalTEF & ".txt" Then
                    Return True
                End If
            Next

        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Function

    ''' <summary>
    ''' Moves EmProcessamento\&lt;NoTransacaoTEF&gt;.txt under the base path NmDiretorio into
    ''' ProcessamentoConcluido. For example, 57 moves EmProcessamento\57.txt to
    ''' ProcessamentoConcluido\57.txt.
    ''' </summary>
    Private Function RemoverArquivoDeTransacaoConfirmada(ByVal NmDiretorio As String, ByVal NoTransacaoTEF As Integer) As Boolean

        RemoverArquivoDeTransacaoConfirmada = False
        Try
            If Not Directory.Exists(NmDiretorio & "\POS\ProcessamentoConcluido") Then
                Directory.CreateDirectory(NmDiretorio & "\POS\ProcessamentoConcluido")
            End If

            Dim dir As New DirectoryInfo(NmDiretorio & "\POS\EmProcessamento")
            Dim dira As FileInfo() = dir.GetFiles()
            Dim dra As FileInfo
            For Each dra In dira
                If dra.Name = NoTransacaoTEF.ToString() + ".txt" Then
                    ' If the destination already exists, the pending copy is deleted instead. This
                    ' keeps the first concluded record and means MoveFile never meets an existing
                    ' target.
                    If My.Computer.FileSystem.FileExists(NmDiretorio & "\POS\ProcessamentoConcluido\" & NoTransacaoTEF.ToString() & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(dra.FullName)
                    Else
                        My.Computer.FileSystem.MoveFile(NmDiretorio & "\POS\EmProcessamento\" & NoTransacaoTEF.ToString() & ".txt", NmDiretorio & "\POS\ProcessamentoConcluido\" & NoTransacaoTEF.ToString() & ".txt")
                    End If
                    Exit For
                End If
            Next
            ' The function also returns True when no matching file was found; it returns False
            ' only after an exception, which is logged.
            RemoverArquivoDeTransacaoConfirmada = True
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Function

    ''' <summary>
    ''' Does the same move as the confirmed case, but into AquivoComErro, and adds handling for a
    ''' destination that appears between the existence check and the move.
    ''' </summary>
    Private Function RemoverArquivoDeTransacaoComErro(ByVal NmDiretorio As String, ByVal NoTransacaoTEF As Integer) As Boolean

        RemoverArquivoDeTransacaoComErro = False
        Try
            If Not Directory.Exists(NmDiretorio & "\POS\AquivoComErro") Then
                Directory.CreateDirectory(NmDiretorio & "\POS\AquivoComErro")
            End If

            Dim dir As New DirectoryInfo(NmDiretorio & "\POS\EmProcessamento")
            Dim dira As FileInfo() = dir.GetFiles()
            Dim dra As FileInfo
            For Each dra In dira
                Try
                    If dra.Name = NoTransacaoTEF.ToString() + ".txt" Then
                        If My.Computer.FileSystem.FileExists(NmDiretorio & "\POS\AquivoComErro\" & NoTransacaoTEF.ToString() & ".txt") Then
                            My.Computer.FileSystem.DeleteFile(dra.FullName)
                        Else
                            My.Computer.FileSystem.MoveFile(NmDiretorio & "\POS\EmProcessamento\" & NoTransacaoTEF.ToString() & ".txt", NmDiretorio & "\POS\AquivoComErro\" & NoTransacaoTEF.ToString() & ".txt")
                        End If
                        Exit For
                    End If
                Catch ex As Exception
                    ' This matches the Portuguese message of the file-exists error raised by
                    ' MoveFile, and in that case the pending copy is dropped. Any other error, or
                    ' a message worded differently, is rethrown to the outer Catch, which logs it
                    ' and returns False.
                    If ex.Message.IndexOf("Não é possível criar um arquivo já existente") > -1 Then
                        My.Computer.FileSystem.DeleteFile(dra.FullName)
                        Exit For
                    End If
                    Throw
                End Try
            Next
            RemoverArquivoDeTransacaoComErro = True
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Function

    ''' <summary>
    ''' Moves the pending file for NoTransacaoTEF into Cancelada. If Cancelada already holds a file
    ''' of that name, for example one written by SalvarArquivoDeTransacaoCancelada, the pending file
    ''' is deleted instead.
    ''' </summary>
    Private Function RemoverArquivoDeTransacaoCancelada(ByVal NmDiretorio As String, ByVal NoTransacaoTEF As Integer) As Boolean

        RemoverArquivoDeTransacaoCancelada = False
        Try
            If Not Directory.Exists(NmDiretorio & "\POS\Cancelada") Then
                Directory.CreateDirectory(NmDiretorio & "\POS\Cancelada")
            End If

            Dim dir As New DirectoryInfo(NmDiretorio & "\POS\EmProcessamento")
            Dim dira As FileInfo() = dir.GetFiles()
            Dim dra As FileInfo
            For Each dra In dira
                If dra.Name = NoTransacaoTEF.ToString() + ".txt" Then
                    If My.Computer.FileSystem.FileExists(NmDiretorio & "\POS\Cancelada\" & NoTransacaoTEF.ToString() & ".txt") Then
                        My.Computer.FileSystem.DeleteFile(dra.FullName)
                    Else
                        My.Computer.FileSystem.MoveFile(NmDiretorio & "\POS\EmProcessamento\" & NoTransacaoTEF.ToString() & ".txt", NmDiretorio & "\POS\Cancelada\" & NoTransacaoTEF.ToString() & ".txt")
                    End If
                    Exit For
                End If
            Next
            RemoverArquivoDeTransacaoCancelada = True
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Function

    ''' <summary>
    ''' Deletes each file directly in NmDiretorio, not in subfolders, whose last write is more than
    ''' 7 days from now. For example, a file written 10 days ago gives 10 &gt; 7 and is removed,
    ''' while one written 7 days ago is kept. A missing folder or a failed delete is logged and
    ''' gives False, and files deleted before the failure stay deleted.
    ''' </summary>
    Private Function ApagarArquivoComMaisDeSeteDias(ByVal NmDiretorio As String) As Boolean

        ApagarArquivoComMaisDeSeteDias = False
        Try
            Dim dir As New DirectoryInfo(NmDiretorio)
            Dim dra As FileInfo

            For Each dra In dir.GetFiles()
                ' Math.Abs means a last write time more than 7 days in the future also counts as
                ' old.
                If Math.Abs(DateDiff(DateInterval.Day, dra.LastWriteTime, Now())) > 7 Then
                    My.Computer.FileSystem.DeleteFile(NmDiretorio & "\" & dra.Name)
                End If
            Next
            ApagarArquivoComMaisDeSeteDias = True
        Catch ex As Exception
            Log.LogErros.Escrever(My.Application.Log, ex, System.Diagnostics.TraceEventType.Error, Contexto.IdClienteBD)
        End Try
    End Function

    ''' <summary>
    ''' Builds a LogSitefPosBP for the POSSITEF module with the current UsuarioVO and returns its
    ''' lookup for this user and terminal. Exceptions are not caught here and reach the caller.
    ''' </summary>
    Private Function ObterTransacaoPosSitef(ByVal CdPessoaUsuaria As Integer, ByVal Terminal As String) As Valor.Comum.VO.PosSitefVO
        Dim LogSitefPosBP As New Valor.LogSitefPosBP(Valor.Comum.Enumerador.ModuloSistema.POSSITEF, UsuarioVO)
        Return LogSitefPosBP.ObterTransacaoPosSitef(CdPessoaUsuaria, Terminal)
    End Function

    ''' <summary>
    ''' Checks an employee's password and, on success, loads the user into both UsuarioVO and
    ''' Contexto, which the rest of the controller reads.
    ''' </summary>
    Private Function VerificarSenha(ByVal CdFuncionario As Integer, ByVal DsSenha As String) As Boolean
        Dim UsuarioBP As UsuarioBP = New UsuarioBP(Valor.Comum.Enumerador.ModuloSistema.POSSITEF, UsuarioVO)
        Dim Usuario As UsuarioBO
        Try

            If IsNumeric(CdFuncionario) Then
                ' The lookup is scoped by Contexto.CdPessoaUsuaria and filtered only by employee
                ' code; the second argument is passed empty.
                Usuario = UsuarioBP.ObterUsuario(Contexto.CdPessoaUsuaria, String.Empty, CdFuncionario)
            Else
                Return False
            End If

            If Not Usuario Is Nothing Then
                ' The stored hash is compared with the MD5 of the trimmed, upper-cased password
                ' plus Constante.SENHA_HASH. Both sides are upper-cased, so neither the password
                ' nor the hex digest is case-sensitive. For example, " abc " and "ABC" produce the
                ' same hash.
                If Usuario.DsCriptoSenha.ToUpper() <> Hash.GerarMD5(DsSenha.Trim.ToUpper + Constante.SENHA_HASH).ToUpper Then
                    Return False
                End If

                ' These fields are written only after the hash matches, so a wrong password leaves
                ' the earlier session values unchanged.
                UsuarioVO.CdUsuario = Usuario.CdUsuario
                UsuarioVO.NmUsuario = Usuario.NmUsuario.ToUpper
                UsuarioVO.DsSenha = Usuario.DsCriptoSenha.ToUpper
                Contexto.CdUsuario = Usuario.CdUsuario
                Contexto.NmUsuario = Usuario.NmUsuario
                Contexto.DsCriptoSenha = Usuario.DsCriptoSenha
                Contexto.CdFuncionario = Usuario.CdFuncionario

                ' Contexto always takes CdFuncionario, but UsuarioVO keeps its earlier value when
                ' the user record holds 0.
                If Usuario.CdFuncionario <> 0 Then
                    UsuarioVO.CdFuncionario = Usuario.CdFuncionario
                End If

                Return True

            Else
                Return False
            End If
        Catch ex As LoginException
            Return False
        Catch ex As Exception
            ' An exception with this HResult is not logged, and the function ends without a
            ' Return, so it gives the Boolean default False. Every other exception is written to
            ' the terminal's text log and also returns False.
            If Not ex.HResult = -2146232060 Then
                Comum.LogErrosEmTxt.Escrever(ParametroTerminalTEFBO.DsCaminhoArquivosTerminalTEF, "POSTEF", ex.Message, ex, Contexto.IdClienteBD)
                Return False
            End If
        End Try
    End Function

#End Region
End Class
