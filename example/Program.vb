''' <summary>
''' Exemplo: cadastra um usuário, confirma o cadastro e efetua o login.
''' </summary>
Module Program

    ''' <summary>
    ''' Runs the user flow in the order it needs. Confirmation reads the ConfirmacaoCadastro that
    ''' IncluirUsuario left on oUsuario. Login then uses the same login and password that were just
    ''' registered.
    ''' </summary>
    Sub Main()
        Dim oBllUsuario As New BLL.BllUsuario()
        Dim oUsuario As New Usuario With {.Login = "exemplo", .Senha = "segredo", .NomeCompleto = "Usuário de Exemplo"}
        oUsuario.UsuarioEmails.Add(New UsuarioEmail With {.EnderecoEmail = "exemplo@example.com", .IndTitular = True, .IndAtivo = True})
        oUsuario.EnderecosUsuarios.Add(New EnderecosUsuario With {.Complemento = "Sala 1"})
        oUsuario.UsuarioPF = New UsuarioPF With {.CPF = "12345678909"}

        oBllUsuario.IncluirUsuario(oUsuario, "Confirme seu cadastro", "Olá @@USUARIO, sua chave: @@CHAVEATIVACAO", "", "", "")
        Console.WriteLine("Usuário cadastrado: " & oUsuario.CodUsuario)
        ' ConfirmacaoCadastro is only read after IncluirUsuario has run. Its Guid Identificador is
        ' passed as text.
        Console.WriteLine("Cadastro confirmado: " & oBllUsuario.ConfirmarCadastro(oUsuario.ConfirmacaoCadastro.Identificador.ToString()))
        Console.WriteLine("Login efetuado: " & oBllUsuario.EfetuarLogin("exemplo", "segredo").Login)
    End Sub

End Module
