Public Class dalRecurso
    Inherits DalGenerics(Of Manutencao)

    ''' <summary>
    ''' Recursos com permissão para o usuário do back office com esse login.
    ''' </summary>
    Public Function ListarRecursos(pIdentificacao As String) As List(Of Manutencao)
        Dim oUsuario = Contexto.Set(Of UsuarioManutencao)().FirstOrDefault(Function(o) o.Identificacao = pIdentificacao)
        Dim intCodUsuario As Integer = If(oUsuario Is Nothing, 0, oUsuario.CodUsuarioManutencao)
        Return Tabela.Where(Function(m) Contexto.Set(Of Permissao)().Any(Function(p) p.CodManutencao = m.CodManutencao AndAlso p.CodUsuarioManutencao = intCodUsuario)).ToList()
    End Function

    Public Function ListarRecursosDisponiveis(pCodUsuario As Integer) As List(Of Manutencao)
        Return Tabela.Where(Function(m) Not Contexto.Set(Of Permissao)().Any(Function(p) p.CodManutencao = m.CodManutencao AndAlso p.CodUsuarioManutencao = pCodUsuario)).ToList()
    End Function

End Class
