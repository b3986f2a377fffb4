' Records that a recipient received and read an email, then notifies the original sender.
' ConfirmarLeitura loads the recipient row and sets its receipt and read flags with one shared
' timestamp. It saves through the inherited SubmitChanges, and only after a successful save does
' it send the caller-supplied message from the configured sender address.
Imports DAL
Imports VOL

Public Class BllEmailDestinatario : Inherits BllGenerics(Of EvimailContext.EmailDestinatario)

    Public Function BuscarPorIdentificador(pCodEmailDestinatario As Integer) As EvimailContext.EmailDestinatario
        Dim dalEmailDestinatario As New DalEmailDestinatario()
        Return dalEmailDestinatario.BuscarPorIdentificador(pCodEmailDestinatario)
    End Function

    Public Function RetornarDestinatariosPorEmail(pCodEmail As Integer) As List(Of String)
        Dim dalEmailDestinatario As New DalEmailDestinatario()
        Return dalEmailDestinatario.RetornarDestinatariosPorEmail(pCodEmail)
    End Function

    Public Function ConfirmarLeitura(pCodEmailDestinatario As Integer, pIndicadorLeituraConteudo As Boolean, pIndicadorLeituraAnexo As Boolean, pConteudoEmail As String, pAssuntoEmail As String) As Boolean
        Try
            Dim objEmailDestinatario = BuscarPorIdentificador(pCodEmailDestinatario)
            ' One timestamp is reused so the receipt, read and change dates match exactly.
            Dim dt As DateTime = DateTime.Now
            If Not objEmailDestinatario Is Nothing Then

                With objEmailDestinatario
                    .indRecebimento = True
                    'Verifica se houve leitura
                    If pIndicadorLeituraConteudo AndAlso (Not .IndLeituraConteudo.HasValue OrElse Not .IndLeituraConteudo) Then
                        'Se não houve, adiciona o dia da primeira leitura
                        .DataLeituraConteudo = dt
                    End If
                    ' The first-read date is set only when the caller reports a read and the
                    ' stored flag is empty or false, so a repeat confirmation keeps the earliest
                    ' date, while the flag itself always takes the caller's value.
                    .IndLeituraConteudo = pIndicadorLeituraConteudo

                    'Verifica se houve leitura
                    If pIndicadorLeituraAnexo AndAlso Not .IndLeituraAnexos Then
                        'Se não houve, adiciona o dia da primeira leitura
                        .DataLeituraAnexos = dt
                    End If
                    ' The attachment flag follows the same pattern and is overwritten by the
                    ' caller's value after the date check.
                    .IndLeituraAnexos = pIndicadorLeituraAnexo

                    .DataRecebimento = dt
                    .DataAlteracao = dt
                    If (SubmitChanges()) Then

                        Dim objEnviar = New VOL.Email()
                        objEnviar.From = VOL.Config.EmailFrom
                        objEnviar.FromName = VOL.Config.NomeFrom
                        objEnviar.ReplyTo = VOL.Config.EmailFrom
                        ' The notice goes to the sender of the original email, reached through the
                        ' recipient's Email navigation.
                        objEnviar.To.Add(objEmailDestinatario.Email.EmailRemetente)
                        objEnviar.Body = pConteudoEmail
                        objEnviar.Subject = pAssuntoEmail
                        objEnviar.IsHtml = True
                        objEnviar.SMTPServer = VOL.Config.SMTPServer

                        Return objEnviar.SendMail()
                    End If
                    Return False
                End With

            End If
        Catch ex As Exception
            objLog.Error("ConfirmarLeitura (BllEmailDestinatario): " & ex.Message)

        End Try

        ' False covers an unknown recipient, a failed save or a logged exception.
        Return False
    End Function
End Class
