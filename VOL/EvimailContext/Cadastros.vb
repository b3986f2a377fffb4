Namespace EvimailContext

    ''' <summary>
    ''' Rows 1 to 3 are seeded by EvimailDataContext. DalTiposTelefone finds them by the exact
    ''' Descricao text.
    ''' </summary>
    Public Class TiposTelefone
        <Key> Public Property CodTipoTelefone As Integer
        Public Property Descricao As String
    End Class

    Public Class TiposUsuario
        <Key> Public Property CodTipoUsuario As Integer
        Public Property Descricao As String
    End Class

    Public Class Estado
        <Key> Public Property CodEstado As Integer
        Public Property NomeEstado As String
        Public Property SiglaEstado As String
    End Class

    Public Class Pai
        <Key> Public Property CodPais As Integer
        Public Property NomePais As String
    End Class

    ''' <summary>
    ''' Read by key through DalParametro.ObterDetalhesParametro.
    ''' </summary>
    Public Class Parametro
        <Key> Public Property CodParametro As Integer
        Public Property Valor As String
    End Class

    ''' <summary>
    ''' Recurso do back office, liberado a um UsuarioManutencao por uma Permissao.
    ''' </summary>
    Public Class Manutencao
        <Key> Public Property CodManutencao As Integer
        Public Property Descricao As String
    End Class

    ''' <summary>
    ''' No Key attribute here: EvimailDataContext makes the pair of codes the key, so a user holds a
    ''' given resource at most once.
    ''' </summary>
    Public Class Permissao
        Public Property CodUsuarioManutencao As Integer
        Public Property CodManutencao As Integer
    End Class

    Public Class UsuarioManutencao
        <Key> Public Property CodUsuarioManutencao As Integer
        ''' <summary>
        ''' Identificacao serves as the login: VerificarLogin checks it is unique, and dalRecurso
        ''' lists permissions by it.
        ''' </summary>
        Public Property Identificacao As String
        Public Property EmailUsuario As String
        ''' <summary>
        ''' Written as passed by DalUsuarioManutencao.AlterarSenha.
        ''' </summary>
        Public Property Senha As String
    End Class

End Namespace
