' Business logic for stored emails. Lookups and counts go straight to a new DalEmail.
' ReenviarEmail loads a stored email by code, builds a fresh VOL.Email from its sender, subject
' and content, and sends it to one given address through the configured SMTP server. Errors there
' are logged through the inherited logger and reported as False.
Imports DAL
Imports VOL
Public Class BllEmail : Inherits BllGenerics(Of EvimailContext.Email)

    Public Function BuscarPorIdentificador(pCodEmail As Integer) As EvimailContext.Email
        Dim dalEmail As New DAL.DalEmail
        Return dalEmail.BuscarPorIdentificador(pCodEmail)
    End Function

    Public Function ReenviarEmail(pCodEmail As Integer, pEmailDestinatario As String) As Boolean
        Try
            Dim objEmail = BuscarPorIdentificador(pCodEmail)
            If Not (objEmail Is Nothing) Then

                Dim objEnviar As New VOL.Email

                ' Body choice: HTML content if non-empty, else plain text if non-empty, else "-".
                ' For example, empty HTML and text "Oi" gives body "Oi", which is still sent with
                ' IsHtml True.
                Dim txtCorpo As String = String.Empty
                If objEmail.EmailConteudo Is Nothing Then
                    txtCorpo = "-"
                Else
                    If (Not objEmail.EmailConteudo.ConteudoHtml Is Nothing) AndAlso (objEmail.EmailConteudo.ConteudoHtml <> String.Empty) Then
                        txtCorpo = objEmail.EmailConteudo.ConteudoHtml
                    Else
                        If Not objEmail.EmailConteudo.ConteudoTexto Is Nothing AndAlso (objEmail.EmailConteudo.ConteudoTexto <> String.Empty) Then
                            txtCorpo = objEmail.EmailConteudo.ConteudoTexto
                        Else
                            txtCorpo = "-"
                        End If
                    End If
                End If

                objEnviar.From = objEmail.EmailRemetente
                objEnviar.FromName = objEmail.NomeRemetente
                objEnviar.ReplyTo = objEmail.EmailRemetente
                ' Only the caller's address receives the copy; the original recipient list is not
                ' used.
                objEnviar.To.Add(pEmailDestinatario)
                objEnviar.Body = txtCorpo
                objEnviar.Subject = objEmail.Assunto
                objEnviar.IsHtml = True
                objEnviar.SMTPServer = VOL.Config.SMTPServer

                Return objEnviar.SendMail()
            End If

        Catch ex As Exception
            objLog.Error("ReenviarEmail (BllEmail): " & ex.Message)
        End Try

        ' Reached when no email matches the code or when sending threw.
        Return False
    End Function

    Public Function ObterQuantidadeEmails() As String
        Dim dalEmail As New DAL.DalEmail
        Return dalEmail.ObterQuantidadeEmails
    End Function

    Public Function ObterQuantidadeEmailAnexos() As String
        Dim dalEmail As New DAL.DalEmail
        Return dalEmail.ObterQuantidadeEmailAnexos
    End Function

    Public Function ObterEmailsEnviadosPorUsuario(codusuario As Integer) As List(Of EvimailContext.Email)
        Dim dalEmail As New DAL.DalEmail
        Return dalEmail.ObterEmailsEnviadosPorUsuario(codusuario)
    End Function

End Class
