Imports DAL

''' <summary>
''' Business layer for orders that combines inherited persistence with two data-access classes.
''' Lookups create a new DalPedido on every call and hold no state between calls. Insertion adds and
''' saves through the inherited Incluir and SubmitChanges, in that order, and sends a confirmation
''' e-mail only after the save succeeds. Updates go through DalPedidoManutencao instead of the
''' inherited save path.
''' </summary>
Public Class BllPedido : Inherits BllGenerics(Of VOL.EvimailContext.Pedido)

    Public Function BuscarPorIdentificador(pCodPedido As Integer) As VOL.EvimailContext.Pedido
        Dim dalPedido As New DalPedido()
        Return dalPedido.BuscarPorIdentificador(pCodPedido)
    End Function

    ''' <summary>
    ''' Adds the order and saves it, and the confirmation runs only after a successful save. Any
    ''' exception, including those rethrown by the base class, is logged and gives False.
    ''' </summary>
    Public Function InserirPedido(pPedido As VOL.EvimailContext.Pedido) As Boolean
        Try
            If Incluir(pPedido) Then
                If SubmitChanges() Then
                    EnviaConfirmacaoPedido(pPedido)
                    Return True
                End If
            End If
        Catch ex As Exception
            objLog.Error("InserirPedido(BllPedido): " & ex.Message)
        End Try
        Return False
    End Function

    Public Function AtualizarPedido(oPedido As VOL.EvimailContext.Pedido) As Boolean
        ' The update is handed to a separate maintenance data-access object, so it does not depend
        ' on the pending changes that Incluir and SubmitChanges work with.
        Dim oPedidoManutencao As New DAL.DalPedidoManutencao()
        Try
            oPedidoManutencao.Atualizar(oPedido)
            Return True
        Catch ex As Exception
            ' The error is neither logged nor rethrown; False is the only signal.
            Return False
        End Try
    End Function

    Public Function ObterTodosPedidosPagos(pCodUsuario As Integer) As List(Of VOL.EvimailContext.Pedido)
        Dim dalPedido As New DalPedido()
        Return dalPedido.ObterTodosPedidosPagos(pCodUsuario)
    End Function

    Public Function ObterUltimoPedido(pCodUsuario As Integer) As VOL.EvimailContext.Pedido
        Dim dalPedido As New DalPedido()
        Return dalPedido.ObterUltimoPedido(pCodUsuario)
    End Function

    ''' <summary>
    ''' Every failure here is caught and logged, so a failed e-mail never turns a saved order into a
    ''' False result from InserirPedido.
    ''' </summary>
    Private Sub EnviaConfirmacaoPedido(pPedido As VOL.EvimailContext.Pedido)
        Try
            Dim objUsuario As VOL.EvimailContext.Usuario = (New BllUsuario()).BuscarPorIdentificador(pPedido.CodUsuario)
            Dim objEmail As New VOL.Email

            objEmail.From = VOL.Config.EmailFrom
            objEmail.FromName = VOL.Config.NomeFrom
            objEmail.ReplyTo = VOL.Config.EmailFrom
            ' First throws if the user has no e-mail marked as IndTitular; the Catch below logs
            ' that exception and no e-mail is sent.
            objEmail.To.Add(objUsuario.UsuarioEmails.First(Function(obj) obj.IndTitular).EnderecoEmail)
            objEmail.Body = "Seu pedido " & pPedido.CodPedido & " foi registrado."
            objEmail.Subject = "Confirmação do pedido " & pPedido.CodPedido
            objEmail.IsHtml = True
            objEmail.SMTPServer = VOL.Config.SMTPServer
            ' A False result from SendMail raises no exception, so it gets its own log entry with
            ' the order number.
            If Not objEmail.SendMail() Then
                objLog.Error("EnviaConfirmacaoPedido (BllPedido): e-mail do pedido " & pPedido.CodPedido & " não enviado")
            End If
        Catch ex As Exception
            objLog.Error("EnviaConfirmacaoPedido (BllPedido): " & ex.Message)
        End Try
    End Sub


End Class
