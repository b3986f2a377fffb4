''' <summary>
''' Usuários do back office e suas permissões.
''' </summary>
Public Class DalUsuarioManutencao
    Inherits Generics

    ''' <summary>
    ''' Initialised after Generics has set Contexto, so it reads the same per-thread context.
    ''' </summary>
    Private ReadOnly Property Usuarios As DbSet(Of UsuarioManutencao) = Contexto.Set(Of UsuarioManutencao)()

    ''' <summary>
    ''' True quando nenhum outro usuário além do código informado usa o e-mail.
    ''' </summary>
    Public Function VerificarEmail(pEmail As String, pCodUsuario As Integer) As Boolean
        ' Pass the edited user's own code so that user's current e-mail does not block it.
        ' VerificarLogin below applies the same rule to Identificacao.
        Return Not Usuarios.Any(Function(o) o.EmailUsuario = pEmail AndAlso o.CodUsuarioManutencao <> pCodUsuario)
    End Function

    Public Function VerificarLogin(pIdentificacao As String, pCodUsuario As Integer) As Boolean
        Return Not Usuarios.Any(Function(o) o.Identificacao = pIdentificacao AndAlso o.CodUsuarioManutencao <> pCodUsuario)
    End Function

    Public Function ObterDetalhesUsuario(pCodUsuario As Integer) As UsuarioManutencao
        Return Usuarios.Find(pCodUsuario)
    End Function

    Public Function ObterDetalhesUsuario(pIdentificacao As String) As UsuarioManutencao
        Return Usuarios.FirstOrDefault(Function(o) o.Identificacao = pIdentificacao)
    End Function

    Public Function ObterDadosPorEmail(pEmail As String) As UsuarioManutencao
        Return Usuarios.FirstOrDefault(Function(o) o.EmailUsuario = pEmail)
    End Function

    Public Sub ExcluirPermissoes(pCodUsuario As Integer)
        ' The predicate alone picks the rows. Every Permissao of that user is removed and saved at
        ' once.
        Excluir(Of Permissao)(Nothing, Function(o) o.CodUsuarioManutencao = pCodUsuario)
    End Sub

    Public Function AlterarSenha(pEmail As String, pNovaSenha As String) As Boolean
        Dim oUsuario = ObterDadosPorEmail(pEmail)
        ' False tells the caller that no back-office user has that e-mail, so nothing changed.
        If oUsuario Is Nothing Then Return False
        ' The new password is stored exactly as passed, with no encryption here.
        oUsuario.Senha = pNovaSenha
        Contexto.SaveChanges()
        Return True
    End Function

End Class
