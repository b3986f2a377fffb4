Imports netDumbster.smtp

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Servidor SMTP de teste e o cadastro de usuários usado pelos testes.
''' </summary>
Module Apoio

    Public Smtp As SimpleSmtpServer

    Sub New()
        Smtp = SimpleSmtpServer.Start(25)
    End Sub

    Public Function NovoCodigo() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Cadastra pelo BllUsuario um usuário com um e-mail, um endereço e um telefone; a senha é o login.
    ''' </summary>
    Public Function NovoUsuario(Optional pConteudoEmail As String = "@@USUARIO") As Usuario
        Dim strCodigo = NovoCodigo()
        Dim oUsuario As New Usuario With {.Login = "login" & strCodigo, .Senha = "login" & strCodigo, .NomeCompleto = "Usuario " & strCodigo}
        oUsuario.UsuarioEmails.Add(New UsuarioEmail With {.EnderecoEmail = strCodigo & "@example.com", .IndTitular = True, .IndAtivo = True})
        oUsuario.EnderecosUsuarios.Add(New EnderecosUsuario With {.Complemento = "Sala 1"})
        oUsuario.TelefonesUsuarios.Add(New TelefonesUsuario())
        oUsuario.UsuarioPF = New UsuarioPF With {.CPF = "cpf" & strCodigo}
        oUsuario.UsuarioPJ = New UsuarioPJ With {.CNPJ = "cnpj" & strCodigo}
        Assert.True(New BLL.BllUsuario().IncluirUsuario(oUsuario, "Cadastro", pConteudoEmail, "manchete", "mensagem", "imagens/"))
        Return oUsuario
    End Function

    ''' <summary>
    ''' O corpo da última mensagem com esse assunto recebida pelo endereço; espera por ela até 5 s.
    ''' </summary>
    Public Function Corpo(pEndereco As String, pAssunto As String) As String
        Dim oMensagem As SmtpMessage = Nothing
        Threading.SpinWait.SpinUntil(Function()
                                         oMensagem = Smtp.ReceivedEmail.LastOrDefault(Function(m) m.Subject = pAssunto AndAlso m.ToAddresses.Any(Function(a) a.Address = pEndereco))
                                         Return oMensagem IsNot Nothing
                                     End Function, 5000)
        Return oMensagem?.MessageParts(0).BodyData
    End Function

    ''' <summary>
    ''' Executa a leitura numa outra thread, com um contexto novo: lê o que está gravado no banco.
    ''' </summary>
    Public Function LidoDoBanco(Of T)(pLeitura As Func(Of T)) As T
        Dim oResultado As T
        Dim oThread As New Threading.Thread(Sub() oResultado = pLeitura())
        oThread.Start()
        oThread.Join()
        Return oResultado
    End Function

End Module
