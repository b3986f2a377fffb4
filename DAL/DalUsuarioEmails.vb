''' <summary>
''' Lookups of users' registered addresses, plus two writes that call SubmitChanges at once. Because
''' the context is shared per thread, that save also writes any change other Dal objects left
''' pending. AlterarIndAtivo narrows the Long with CInt, and an unknown code leaves Nothing, so the
''' toggle raises an exception.
''' </summary>
Public Class DalUsuarioEmails
    Inherits DalGenerics(Of UsuarioEmail)

    Public Function BuscarEmailsRegistradosPorUsuario(pCodUsuario As Integer) As List(Of UsuarioEmail)
        Return Tabela.Where(Function(o) o.CodUsuario = pCodUsuario).ToList()
    End Function

    Public Function BuscarUsuarioPorEmail(pEmail As String) As UsuarioEmail
        Return Tabela.FirstOrDefault(Function(o) o.EnderecoEmail = pEmail)
    End Function

    ''' <summary>
    ''' Inverte o IndAtivo do e-mail, e grava.
    ''' </summary>
    Public Sub AlterarIndAtivo(pCodUsuarioEmail As Long)
        Dim oUsuarioEmail = BuscarPorIdentificador(CInt(pCodUsuarioEmail))
        oUsuarioEmail.IndAtivo = Not oUsuarioEmail.IndAtivo
        SubmitChanges()
    End Sub

    Public Sub InserirEmail(oUsuarioEmail As UsuarioEmail)
        Incluir(oUsuarioEmail)
        SubmitChanges()
    End Sub

End Class
