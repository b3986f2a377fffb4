''' <summary>
''' Lists Manutencao rows by their Permissao links: those granted to a back-office login, or those
''' not yet granted to a user code.
''' </summary>
Public Class dalRecurso
    Inherits DalGenerics(Of Manutencao)

    ''' <summary>
    ''' Recursos com permissão para o usuário do back office com esse login.
    ''' </summary>
    Public Function ListarRecursos(pIdentificacao As String) As List(Of Manutencao)
        ' This query is deferred and runs as a subquery inside the next one, so a login with no
        ' UsuarioManutencao gives an empty list.
        Dim usuarios = Contexto.Set(Of UsuarioManutencao)().Where(Function(u) u.Identificacao = pIdentificacao)
        Return Tabela.Where(Function(m) Contexto.Set(Of Permissao)().Any(Function(p) p.CodManutencao = m.CodManutencao AndAlso usuarios.Any(Function(u) u.CodUsuarioManutencao = p.CodUsuarioManutencao))).ToList()
    End Function

    Public Function ListarRecursosDisponiveis(pCodUsuario As Integer) As List(Of Manutencao)
        ' An unknown user code matches no Permissao, so every row is returned.
        Return Tabela.Where(Function(m) Not Contexto.Set(Of Permissao)().Any(Function(p) p.CodManutencao = m.CodManutencao AndAlso p.CodUsuarioManutencao = pCodUsuario)).ToList()
    End Function

End Class
