Imports BLL
Imports VOL.Enumeracao

Public Class UsuarioTestes

    Private ReadOnly oBll As New BllUsuario()

    <Fact>
    Public Sub CadastroPodeSerLidoDeVoltaComSenhaCifradaConfirmacaoEEmail()
        Dim oUsuario = NovoUsuario("@@USUARIO|@@MANCHETE|@@MENSAGEM|@@CAMINHOIMAGENS|@@SITECOMPLETO|@@SITEINCOMPLETO|@@CHAVEATIVACAO")
        Dim oLido = LidoDoBanco(Function() oBll.BuscarPorIdentificador(oUsuario.CodUsuario))
        Dim strGuid = oLido.ConfirmacaoCadastro.Identificador.ToString()
        Dim strSite = "http://localhost/Webforms/ConfirmacaoCadastro.aspx"
        Assert.Equal(oUsuario.Login, oLido.Login)
        ' The test user's password equals its login, so the stored value must differ from the
        ' login but decrypt back to it with DESCrypt.
        Assert.NotEqual(oUsuario.Login, oLido.Senha)
        Assert.Equal(oUsuario.Login, New Marlin.Criptografia.Marlin.DESCrypt().Decrypt(oLido.Senha))
        Assert.NotEqual(Guid.Empty, oLido.ConfirmacaoCadastro.Identificador)
        Assert.Equal(Date.Today, oLido.DataInclusao.Date)
        Assert.Equal(Date.Today, oLido.UsuarioEmails(0).DataInclusao.Date)
        Assert.Equal(oUsuario.NomeCompleto & "|manchete|mensagem|imagens/|" & strSite & "?guid=" & strGuid & "|" & strSite & "|" & strGuid, Corpo(oUsuario.UsuarioEmails(0).EnderecoEmail, "Cadastro"))
    End Sub

    <Fact>
    Public Sub ConfirmarCadastroPeloGuid()
        Dim oUsuario = NovoUsuario()
        Assert.True(oBll.ConfirmarCadastro(oUsuario.ConfirmacaoCadastro.Identificador.ToString()))
        Assert.NotNull(LidoDoBanco(Function() oBll.BuscarPorIdentificador(oUsuario.CodUsuario).ConfirmacaoCadastro.DataConfirmacao))
        ' An unknown but well-formed GUID and a string that is not a GUID both give False rather
        ' than an exception.
        Assert.False(oBll.ConfirmarCadastro(Guid.NewGuid().ToString()))
        Assert.False(oBll.ConfirmarCadastro("guid-invalido"))
    End Sub

    <Fact>
    Public Sub EfetuarLoginConfereASenha()
        Dim oUsuario = NovoUsuario()
        ' With the right password, login returns the user with that code; with a wrong one, it
        ' returns Nothing.
        Assert.Equal(oUsuario.CodUsuario, oBll.EfetuarLogin(oUsuario.Login, oUsuario.Login).CodUsuario)
        Assert.Null(oBll.EfetuarLogin(oUsuario.Login, "errada"))
    End Sub

    <Fact>
    Public Sub AlterarSenhaTrocaASenhaDoLogin()
        Dim oUsuario = NovoUsuario()
        ' AlterarSenha takes the user code as a string, and after it succeeds the old password
        ' (the login) stops working.
        Assert.True(oBll.AlterarSenha(oUsuario.CodUsuario.ToString(), "nova"))
        Assert.NotNull(oBll.EfetuarLogin(oUsuario.Login, "nova"))
        Assert.Null(oBll.EfetuarLogin(oUsuario.Login, oUsuario.Login))
    End Sub

    <Fact>
    Public Sub RecuperarSenhaEnviaASenhaOuDizPorQueNao()
        Dim oUsuario = NovoUsuario()
        Dim strEmail = oUsuario.UsuarioEmails(0).EnderecoEmail
        ' The password template resolves to name, login and plaintext password, so the expected
        ' body repeats the login twice.
        Assert.True(oBll.RecuperarSenha(strEmail, "Senha", "@@USUARIO|@@LOGINUSUARIO|@@SENHA"))
        ' The outcome is read from EnumRetorno after each call, because the Boolean alone does not
        ' say why recovery failed.
        Assert.Equal(EnumRetornoRecuperarSenha.Ok, oBll.EnumRetorno)
        Assert.Equal(oUsuario.NomeCompleto & "|" & oUsuario.Login & "|" & oUsuario.Login, Corpo(strEmail, "Senha"))

        Assert.False(oBll.RecuperarSenha("ninguem@example.com", "Senha", ""))
        Assert.Equal(EnumRetornoRecuperarSenha.UsuarioNaoExistente, oBll.EnumRetorno)

        ' With the SMTP server stopped, sending fails and the result is ErroEmail; the Finally
        ' block restarts it on port 25 even if an assertion throws, so later tests can still read
        ' mail.
        Smtp.Stop()
        Try
            Assert.False(oBll.RecuperarSenha(strEmail, "Senha", ""))
            Assert.Equal(EnumRetornoRecuperarSenha.ErroEmail, oBll.EnumRetorno)
        Finally
            Smtp = netDumbster.smtp.SimpleSmtpServer.Start(25)
        End Try
    End Sub

    <Fact>
    Public Sub AlterarUsuarioTrocaTelefonesEComplemento()
        Dim oUsuario = oBll.BuscarPorIdentificador(NovoUsuario().CodUsuario)
        Dim oTelefoneAntigo = oUsuario.TelefonesUsuarios(0)
        oUsuario.TelefonesUsuarios.Remove(oTelefoneAntigo)
        oUsuario.TelefonesUsuarios.Add(New TelefonesUsuario())
        ' An empty Complemento is expected to come back as Nothing.
        oUsuario.EnderecosUsuarios(0).Complemento = ""
        oUsuario.NomeCompleto = "Alterado"
        Assert.True(oBll.AlterarUsuario(oUsuario))

        Dim oLido = LidoDoBanco(Function() oBll.BuscarPorIdentificador(oUsuario.CodUsuario))
        Assert.Equal("Alterado", oLido.NomeCompleto)
        Assert.Null(oLido.EnderecosUsuarios(0).Complemento)
        Assert.NotEqual(oTelefoneAntigo.CodTelefoneUsu, oLido.TelefonesUsuarios.Single().CodTelefoneUsu)
    End Sub

    <Fact>
    Public Sub BuscasEVerificacoesDeExistencia()
        Dim oUsuario = NovoUsuario()
        Dim oOutro = NovoUsuario()
        Dim strEmail = oUsuario.UsuarioEmails(0).EnderecoEmail
        ' All six lookups must resolve to the same CodUsuario.
        For Each oAchado In {oBll.ObterUsuarioPorEmailTitular(strEmail), oBll.ObterUsuarioPorEmail(strEmail), oBll.ObterUsuarioPorCPF(oUsuario.UsuarioPF.CPF),
                             oBll.ObterUsuarioPorCNPJ(oUsuario.UsuarioPJ.CNPJ), oBll.ObterUsuarioPorLogin(oUsuario.Login), oBll.ObterUsuarioPorGuid(oUsuario.ConfirmacaoCadastro.Identificador.ToString())}
            Assert.Equal(oUsuario.CodUsuario, oAchado.CodUsuario)
        Next

        ' Each check takes a value and a user code. It is True when the value belongs to a user
        ' other than the one given, False for the owner's own code and False for an unknown value.
        ' The tuple list runs the same three assertions for all five checks.
        For Each oVerificacao In {(Verificar:=New Func(Of String, Integer, Boolean)(AddressOf oBll.VerificarExistenciaEmailTitular), Valor:=strEmail),
                                  (Verificar:=New Func(Of String, Integer, Boolean)(AddressOf oBll.VerificarExistenciaEmail), Valor:=strEmail),
                                  (Verificar:=New Func(Of String, Integer, Boolean)(AddressOf oBll.VerificarExistenciaCPF), Valor:=oUsuario.UsuarioPF.CPF),
                                  (Verificar:=New Func(Of String, Integer, Boolean)(AddressOf oBll.VerificarExistenciaCNPJ), Valor:=oUsuario.UsuarioPJ.CNPJ),
                                  (Verificar:=New Func(Of String, Integer, Boolean)(AddressOf oBll.VerificarExistenciaLogin), Valor:=oUsuario.Login)}
            Assert.True(oVerificacao.Verificar.Invoke(oVerificacao.Valor, oOutro.CodUsuario))
            Assert.False(oVerificacao.Verificar.Invoke(oVerificacao.Valor, oUsuario.CodUsuario))
            Assert.False(oVerificacao.Verificar.Invoke("desconhecido", oOutro.CodUsuario))
        Next
    End Sub

    <Fact>
    Public Sub EnderecosDeEmailDoUsuario()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        Dim oBllEmails As New BllUsuarioEmails()
        Dim oAdicional As New UsuarioEmail With {.CodUsuario = intCodUsuario, .EnderecoEmail = NovoCodigo() & "@example.com", .IndAtivo = True}
        oBllEmails.InserirEmail(oAdicional)
        ' Two addresses are expected: the one NovoUsuario creates and the one just inserted.
        Assert.Equal(2, oBll.ObterEnderecosDeEmailPorUsuario(intCodUsuario).Count)
        Assert.Equal(2, oBllEmails.BuscarEmailsRegistradosPorUsuario(intCodUsuario).Count)
        Assert.Contains(oAdicional, oBllEmails.BuscarTodosEmailsRegistrados())
        ' Assert.Same requires both lookups to return the very instance that was inserted.
        Assert.Same(oAdicional, oBllEmails.BuscarUsuarioPorEmail(oAdicional.EnderecoEmail))
        Assert.Same(oAdicional, oBll.ObterUsuarioEmailPorCodUsuarioEmail(oAdicional.CodUsuarioEmail))

        ' Removing an additional email only marks it inactive: the record is still found
        ' afterwards with IndAtivo False, and the True overload then lists just the one remaining
        ' address.
        Assert.True(oBll.RemoverEmailAdicional(oAdicional.CodUsuarioEmail))
        Assert.False(LidoDoBanco(Function() oBll.ObterUsuarioEmailPorCodUsuarioEmail(oAdicional.CodUsuarioEmail).IndAtivo))
        Assert.Single(oBll.ObterEnderecosDeEmailPorUsuario(intCodUsuario, True))
        ' AlterarIndAtivo brings the inactive address back to active.
        oBllEmails.AlterarIndAtivo(oAdicional.CodUsuarioEmail)
        Assert.True(LidoDoBanco(Function() oBll.ObterUsuarioEmailPorCodUsuarioEmail(oAdicional.CodUsuarioEmail).IndAtivo))
    End Sub

    <Fact>
    Public Sub TelefonesETiposDeTelefone()
        Dim oUsuario = NovoUsuario()
        ' The user's only phone, as listed by user, is the one created with it.
        Assert.Equal(oUsuario.TelefonesUsuarios(0).CodTelefoneUsu, New BllTelefoneUsuario().ObterTelefonesPorUsuario(oUsuario.CodUsuario).Single().CodTelefoneUsu)
        Dim oTipos As New BllTiposTelefone()
        ' Each type lookup must return the row with the matching fixed description.
        Assert.Equal("Celular", oTipos.BuscarTipoTelefoneCelular().Descricao)
        Assert.Equal("Residencial", oTipos.BuscarTipoTelefoneResidencial().Descricao)
        Assert.Equal("Comercial", oTipos.BuscarTipoTelefoneComercial().Descricao)
    End Sub

End Class
