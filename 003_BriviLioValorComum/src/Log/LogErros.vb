Namespace Log
Public Class LogErros

    Public Shared Sub Escrever(ByVal logs As Microsoft.VisualBasic.Logging.Log, ByVal ex As Exception, ByVal severity As System.Diagnostics.TraceEventType, IdCliente As Integer)

        Serilog.Log.Error(Of SLog.Template)(ex, "{@Dados} ", New SLog.Template() With {.IdCliente = IdCliente, .NmComputador = My.Computer.Name})

        Dim sbLog As New Text.StringBuilder

        sbLog.AppendLine(String.Format("Data e hora : {0}", DateTime.Now))
        sbLog.AppendLine("------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Mensagem    : {0}", ex.Message))
        sbLog.AppendLine("------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Origem      : {0}", ex.Source))
        sbLog.AppendLine("------------------------------------------------------------------------------------------------")
        sbLog.AppendLine(String.Format("Rastreamento: {0}", ex.StackTrace))
        sbLog.AppendLine("================================================================================================")
        sbLog.AppendLine("")

        ' Cria um Exception temporário apenas para poder gravar o Log com o método padrão
        ' da biblioteca (porque se usássemos o Exception que veio no parâmetro, a mensagem
        ' iria gravar apenas a mensagem de erros dele).
        Dim tempEx As New Exception(sbLog.ToString)

        ' Grava o Log de erro no arquivo.
        logs.WriteException(tempEx, severity, sbLog.ToString)

    End Sub
    Public Shared Sub EscreverLogTexto0909(ByVal DsCaminhoLog As String, ByVal msgLog As String)

        Dim arquivo As New IO.StreamWriter(DsCaminhoLog, True)

        arquivo.WriteLine(msgLog)

        If arquivo IsNot Nothing Then
            arquivo.Close()
        End If

    End Sub

End Class
End Namespace
