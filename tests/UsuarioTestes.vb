Public Class UsuarioTestes

    <Fact>
    Public Sub CadastroPodeSerLidoDeVolta()
        Dim oUsuario = NovoUsuario()
        Dim oLido = New BLL.BllUsuario().BuscarPorIdentificador(oUsuario.CodUsuario)
        Assert.Equal(oUsuario.Login, oLido.Login)
        Assert.Equal(oUsuario.UsuarioEmails(0).EnderecoEmail, oLido.UsuarioEmails.Single().EnderecoEmail)
    End Sub

End Class
