''' <summary>
''' Mensagem a enviar pelo servidor SMTP.
''' </summary>
Public Class Email
    Public Property From As String
    Public Property FromName As String
    Public Property ReplyTo As String
    ''' <summary>
    ''' Starts as an empty list, so callers add addresses. Each one becomes a recipient in SendMail.
    ''' </summary>
    Public Property [To] As New List(Of String)
    Public Property Subject As String
    Public Property Body As String
    Public Property IsHtml As Boolean
    Public Property SMTPServer As String

    ''' <summary>
    ''' Envia a mensagem; False quando não foi enviada.
    ''' </summary>
    Public Function SendMail() As Boolean
        Try
            ' MailAddress throws on an invalid From. The Catch turns that into False, as it does
            ' any send failure.
            Using oMensagem As New MailMessage With {.From = New MailAddress(From, FromName), .Subject = Subject, .Body = Body, .IsBodyHtml = IsHtml}, oSmtp As New SmtpClient(SMTPServer)
                ' ReplyTo must be set, because ReplyToList rejects an empty value.
                oMensagem.ReplyToList.Add(ReplyTo)
                For Each strEndereco In [To]
                    oMensagem.To.Add(strEndereco)
                Next
                oSmtp.Send(oMensagem)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
