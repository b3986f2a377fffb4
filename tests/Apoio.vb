Imports netDumbster.smtp

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Servidor SMTP de teste e o cadastro de usuários usado pelos testes.
''' </summary>
Module Apoio

    Public ReadOnly Smtp As SimpleSmtpServer = SimpleSmtpServer.Start(25)

    Public Function NovoCodigo() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Cadastra pelo BllUsuario um usuário pessoa física com um e-mail, um endereço e um telefone.
    ''' </summary>
    Public Function NovoUsuario(Optional pConteudoEmail As String = "Olá @@USUARIO") As Usuario
        Dim strCodigo = NovoCodigo()
        Dim oUsuario As New Usuario With {.Login = "login" & strCodigo, .Senha = "senha" & strCodigo, .NomeCompleto = "Usuário " & strCodigo}
        oUsuario.UsuarioEmails.Add(New UsuarioEmail With {.EnderecoEmail = strCodigo & "@example.com", .IndTitular = True, .IndAtivo = True})
        oUsuario.EnderecosUsuarios.Add(New EnderecosUsuario With {.Complemento = ""})
        oUsuario.TelefonesUsuarios.Add(New TelefonesUsuario())
        oUsuario.UsuarioPF = New UsuarioPF With {.CPF = strCodigo}
        Assert.True(New BLL.BllUsuario().IncluirUsuario(oUsuario, "Cadastro", pConteudoEmail, "manchete", "mensagem", "imagens/"))
        Return oUsuario
    End Function

    Public Function MensagensPara(pEndereco As String) As List(Of SmtpMessage)
        Return Smtp.ReceivedEmail.Where(Function(m) m.ToAddresses.Any(Function(a) a.Address = pEndereco)).ToList()
    End Function

End Module
