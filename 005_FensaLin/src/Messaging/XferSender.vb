Imports System.Net.Mail

Namespace Global.Messaging
    ''' <summary>
    ''' Delivers one message by mail (System.Net.Mail). The SMTP server is the setting SMTP_SERVER
    ''' ("host" or "host:port", default 127.0.0.1:25); the sender is the setting SMTP_FROM, else the
    ''' admin address. attachments holds file paths joined with "|". result is -1 when sent, 0 when not.
    ''' </summary>
    Public Class XferSender
        Public Shared Sub Send(ByVal subject As String, ByVal body As String, ByVal attachments As String, ByVal recipient As String, ByVal cc As String, ByRef result As Integer)
            result = 0
            Try
                Dim server As String = If(Environment.GetEnvironmentVariable("SMTP_SERVER"), "127.0.0.1:25")
                Dim port As Integer = 25
                If server.Contains(":") Then
                    port = CInt(server.Substring(server.IndexOf(":") + 1))
                    server = server.Substring(0, server.IndexOf(":"))
                End If
                Dim sender_address As String = If(Environment.GetEnvironmentVariable("SMTP_FROM"), FensaLin.soltazo_public_variables.ADMIN_EMAIL_ADDRESS)
                If sender_address = "" Then sender_address = "processor@localhost"

                Using message As New MailMessage(sender_address, recipient, subject, body)
                    If cc <> "" Then message.CC.Add(cc)
                    For Each attachment As String In If(attachments, "").Split("|"c)
                        If attachment <> "" AndAlso IO.File.Exists(attachment) Then message.Attachments.Add(New Attachment(attachment))
                    Next
                    Using client As New SmtpClient(server, port)
                        client.Send(message)
                    End Using
                End Using
                result = -1
            Catch ex As Exception
                FensaLin.soltazo_logger.log("", "XferSender.Send failed: " & ex.Message)
            End Try
        End Sub
    End Class

    ''' <summary>The result slot that callers hand to SubmitXfer when they do not read it.</summary>
    Public Class MessageStatus
        Public Shared SendResult As Integer
    End Class

    ''' <summary>
    ''' The console's own log: Write adds a line to the program log; Listener.Notify records an
    ''' event for whoever watches that log.
    ''' </summary>
    Public Class ConsoleLog
        Public Shared ReadOnly Listener As New ConsoleLogListener

        Public Shared Sub Write(ByVal text As String)
            FensaLin.soltazo_logger.log("", text)
        End Sub
    End Class

    Public Class ConsoleLogListener
        Public Sub Notify(ByVal event_name As String)
            ConsoleLog.Write("notify: " & event_name)
        End Sub
    End Class
End Namespace
