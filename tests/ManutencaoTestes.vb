Imports BLL

Public Class ManutencaoTestes

    ''' <summary>
    ''' The expected text must match the returned message character for character.
    ''' </summary>
    Private Const MensagemEmailEmUso As String = "O e-mail informado já está sendo utilizado por outro usuário!"
    Private ReadOnly oBll As New BllUsuarioManutencao()

    ''' <summary>
    ''' InserirUsuario reports success as an empty string and failure as a message.
    ''' </summary>
    Private Function NovoUsuarioManutencao() As UsuarioManutencao
        Dim strCodigo = NovoCodigo()
        Dim oUsuario As New UsuarioManutencao With {.Identificacao = "adm" & strCodigo, .EmailUsuario = strCodigo & "@example.com", .Senha = "senha"}
        Assert.Equal("", oBll.InserirUsuario(oUsuario))
        Return oUsuario
    End Function

    <Fact>
    Public Sub UsuariosDoBackOfficeTemEmailUnico()
        Dim oUsuario = NovoUsuarioManutencao()
        Dim oOutro = NovoUsuarioManutencao()
        Dim oRepetido As New UsuarioManutencao With {.Identificacao = "adm" & NovoCodigo(), .EmailUsuario = oUsuario.EmailUsuario}
        ' An email already held by another back-office user is refused even with a new
        ' Identificacao.
        Assert.Equal(MensagemEmailEmUso, oBll.InserirUsuario(oRepetido))
        ' The refused user was not stored, so looking up its Identificacao gives Nothing.
        Assert.Null(oBll.ObterDetalhesUsuario(oRepetido.Identificacao))
        Assert.Same(oUsuario, oBll.ObterDetalhesUsuario(oUsuario.CodUsuarioManutencao))
        ' ObterDetalhesUsuario accepts either the numeric code or the Identificacao.
        Assert.Same(oUsuario, oBll.ObterDetalhesUsuario(oUsuario.Identificacao))
        Assert.Same(oUsuario, oBll.ObterDadosPorEmail(oUsuario.EmailUsuario))

        oUsuario.Identificacao &= "x"
        Assert.Equal("", oBll.AlterarUsuario(oUsuario))
        ' A fresh read confirms that AlterarUsuario saved the new Identificacao.
        Assert.Equal(oUsuario.Identificacao, LidoDoBanco(Function() oBll.ObterDetalhesUsuario(oUsuario.CodUsuarioManutencao).Identificacao))
        ' Moving another user onto an email already in use is refused with the same message, even
        ' though the object carries only a code and an email.
        Assert.Equal(MensagemEmailEmUso, oBll.AlterarUsuario(New UsuarioManutencao With {.CodUsuarioManutencao = oOutro.CodUsuarioManutencao, .EmailUsuario = oUsuario.EmailUsuario}))

        ' Passing the owner's own code lets the email through. Without a code, the email counts as
        ' taken.
        Assert.True(oBll.ValidarRegrasUsuario(oUsuario.EmailUsuario, oUsuario.CodUsuarioManutencao))
        Assert.False(oBll.ValidarRegrasUsuario(oUsuario.EmailUsuario))
        Assert.False(oBll.VerificarEmail(oUsuario.EmailUsuario, oOutro.CodUsuarioManutencao))
        ' VerificarLogin follows the same rule: the owner's own code passes, and no code means the
        ' login is taken.
        Assert.True(oBll.VerificarLogin(oUsuario.Identificacao, oUsuario.CodUsuarioManutencao))
        Assert.False(oBll.VerificarLogin(oUsuario.Identificacao))

        ' AlterarSenha finds the user by email and returns False when no user has that address.
        Assert.True(oBll.AlterarSenha(oUsuario.EmailUsuario, "nova"))
        Assert.Equal("nova", LidoDoBanco(Function() oBll.ObterDadosPorEmail(oUsuario.EmailUsuario).Senha))
        Assert.False(oBll.AlterarSenha("ninguem@example.com", "nova"))
    End Sub

    <Fact>
    Public Sub PermissoesLiberamRecursos()
        Dim oUsuario = NovoUsuarioManutencao()
        Dim oOutro = NovoUsuarioManutencao()
        Dim oCadastro As New Manutencao With {.Descricao = "Cadastro"}
        Dim oRelatorio As New Manutencao With {.Descricao = "Relatorio"}
        With New BllGenerics(Of Manutencao)()
            .Incluir(oCadastro)
            .Incluir(oRelatorio)
            .SubmitChanges()
        End With
        ' First user gets Cadastro and Relatorio; second user gets only Cadastro.
        For Each oPermissao In {(oUsuario, oCadastro), (oUsuario, oRelatorio), (oOutro, oCadastro)}
            oBll.IncluirRecurso(New Permissao With {.CodUsuarioManutencao = oPermissao.Item1.CodUsuarioManutencao, .CodManutencao = oPermissao.Item2.CodManutencao})
        Next
        Dim oBllRecurso As New BllRecurso()
        ' Sorted by code so the comparisons do not depend on the order ListarRecursos returns.
        Dim Recursos = Function(pUsuario As UsuarioManutencao) oBllRecurso.ListarRecursos(pUsuario.Identificacao).OrderBy(Function(o) o.CodManutencao)
        Assert.Equal({oCadastro, oRelatorio}, Recursos(oUsuario))
        ' Available resources for oOutro include what it has not been granted (Relatorio) and
        ' leave out what it already has (Cadastro).
        Assert.Contains(oRelatorio, oBllRecurso.ListarRecursosDisponiveis(oOutro.CodUsuarioManutencao))
        Assert.DoesNotContain(oCadastro, oBllRecurso.ListarRecursosDisponiveis(oOutro.CodUsuarioManutencao))

        ' Removing one user-resource pair leaves the other user's grant of the same resource in
        ' place.
        oBll.ExcluirRecurso(New Permissao With {.CodUsuarioManutencao = oUsuario.CodUsuarioManutencao, .CodManutencao = oCadastro.CodManutencao})
        Assert.Equal({oRelatorio}, Recursos(oUsuario))
        Assert.Equal({oCadastro}, Recursos(oOutro))
        ' ExcluirPermissoes clears every grant of that one user only.
        oBll.ExcluirPermissoes(oUsuario.CodUsuarioManutencao)
        Assert.Empty(Recursos(oUsuario))
        Assert.Equal({oCadastro}, Recursos(oOutro))
    End Sub

    <Fact>
    Public Sub ParametroAlteradoELidoDeVolta()
        Dim oBllParametro As New BllParametro()
        Dim oParametro As New Parametro With {.Valor = "antigo"}
        ' InserirParametro and AlterarParametro signal success with an empty string.
        Assert.Equal("", oBllParametro.InserirParametro(oParametro))
        Dim oLido = oBllParametro.ObterDetalhesParametro(oParametro.CodParametro)
        oLido.Valor = "novo"
        Assert.Equal("", oBllParametro.AlterarParametro(oLido))
        Assert.Equal("novo", LidoDoBanco(Function() oBllParametro.ObterDetalhesParametro(oParametro.CodParametro).Valor))
    End Sub

    <Fact>
    Public Sub EstadosPorCodigoNomeESigla()
        Dim oBllEstado As New BllEstado()
        Dim strCodigo = NovoCodigo()
        Dim oZeta As New Estado With {.NomeEstado = "Zeta " & strCodigo, .SiglaEstado = "Z" & strCodigo}
        Dim oAlfa As New Estado With {.NomeEstado = "Alfa " & strCodigo, .SiglaEstado = "A" & strCodigo}
        oBllEstado.Incluir(oZeta)
        oBllEstado.Incluir(oAlfa)
        oBllEstado.SubmitChanges()
        Assert.Same(oZeta, oBllEstado.BuscarPorIdentificador(oZeta.CodEstado))
        Assert.Same(oZeta, oBllEstado.BuscarPorNome(oZeta.NomeEstado))
        Assert.Same(oZeta, oBllEstado.BuscarPorSigla(oZeta.SiglaEstado))
        ' The UFs must already come back sorted by sigla, and the "A" state created here must be
        ' among them.
        Dim lstSiglas = oBllEstado.ObterUFsOrdenadas().Select(Function(o) o.SiglaEstado).ToList()
        Assert.Equal(lstSiglas.Order(), lstSiglas)
        Assert.Contains(oAlfa.SiglaEstado, lstSiglas)
    End Sub

    <Fact>
    Public Sub ListasGenericasIncluemEExcluem()
        Dim oBllPais As New BllPais()
        Dim oPais As New Pai With {.NomePais = "Brasil"}
        ' AndAlso skips SubmitChanges when Incluir returns False, and both must return True here.
        Assert.True(oBllPais.Incluir(oPais) AndAlso oBllPais.SubmitChanges())
        Assert.Contains(LidoDoBanco(Function() oBllPais.ListarTodos()), Function(o) o.CodPais = oPais.CodPais)
        Assert.True(oBllPais.Excluir(oPais) AndAlso oBllPais.SubmitChanges())
        Assert.DoesNotContain(LidoDoBanco(Function() oBllPais.ListarTodos()), Function(o) o.CodPais = oPais.CodPais)

        Dim oBllTipos As New BllTiposUsuario()
        Dim oTipo As New TiposUsuario With {.Descricao = "Cliente"}
        Assert.True(oBllTipos.Incluir(oTipo) AndAlso oBllTipos.SubmitChanges())
        Assert.Contains(oTipo, oBllTipos.ListarTodos())
        ' BllTiposUsuario.Incluir is expected to throw NotImplementedException when given Nothing.
        Assert.Throws(Of NotImplementedException)(Function() oBllTipos.Incluir(Nothing))
    End Sub

End Class
