' Sends HTML e-mail through a caller-given SMTP server as one separate message per address in a
' semicolon-separated recipient list. Each message carries the same subject, body and file
' attachments. For each recipient, a new message and a new SmtpClient are created, used once and
' disposed.
Imports System.Net.Mail
Imports System.Net

Namespace GerarEMail
Public Class EMail

    ''' <summary>
    ''' Enviar email por Outlook
    ''' </summary>
    Public Shared Function EnviarEMailPeloOutlook(ByVal destinatiro As String, ByVal assunto As String, ByVal anexo As String, ByVal mensagem As String) As Boolean
        Return False

    End Function

    ''' <summary>
    ''' Porta and SSL are strings that are converted implicitly when they are assigned to the
    ''' client. A non-numeric port, or an SSL value that is not a Boolean string such as "True",
    ''' throws at that point.
    ''' </summary>
    Public Shared Function EnviarEMailPeloGenerico(ByVal ServidorSMTP As String, ByVal Porta As String, ByVal SSL As String, ByVal Usuario As String, ByVal Senha As String, ByVal EmailRemetente As String, _
      ByVal EmailDestinatario As String, ByVal Assunto As String, ByVal Anexo As String, ByVal Mensagem As String) As Boolean
        Try
            Dim Destinatario() As String
            Dim DestinatarioItem As String
            Dim MensagemEmail As MailMessage
            Dim AnexoItem() As String
            Dim SMTP As SmtpClient
            Destinatario = Split(EmailDestinatario, ";")
            For Each DestinatarioItem In Destinatario
                '====================================
                'Criar a mensagem
                '====================================
                MensagemEmail = New MailMessage(EmailRemetente, DestinatarioItem)
                MensagemEmail.Body = Mensagem
                MensagemEmail.IsBodyHtml = True
                MensagemEmail.Subject = Assunto
                '====================================
                'Anexos
                '====================================
                If Anexo <> String.Empty Then
                    ' Attachments are reopened from disk for every recipient. A missing path
                    ' throws before that recipient's send, after earlier recipients have already
                    ' received their messages.
                    AnexoItem = Anexo.Split(";")
                    For Each AnexoItemUnitario As String In AnexoItem
                        MensagemEmail.Attachments.Add(New System.Net.Mail.Attachment(AnexoItemUnitario))
                    Next
                End If

                '===============================================
                'Configurar o acesso ao servidor SMTP
                '===============================================
                SMTP = New SmtpClient(ServidorSMTP, Porta)
                SMTP.Credentials = New NetworkCredential(Usuario, Senha)
                SMTP.EnableSsl = SSL
                SMTP.Port = Porta
                '====================================
                'Enviar e-mail
                '====================================
                Try
                    SMTP.Send(MensagemEmail)
                Finally
                    ' Releases the attachment file handles and the SMTP connection before the next recipient.
                    MensagemEmail.Dispose()
                    SMTP.Dispose()
                End Try
            Next
            ' Reached only when every recipient was sent. Any failure propagates as an exception
            ' instead of returning False.
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
End Namespace
