''' <summary>
''' Each public method fetches one phone type by a fixed Descricao text. That text must equal the
''' rows seeded by EvimailDataContext (Residencial, Comercial, Celular). When no row carries that
''' exact text, the result is Nothing.
''' </summary>
Public Class DalTiposTelefone
    Inherits DalGenerics(Of TiposTelefone)

    Public Function BuscarTipoTelefoneCelular() As TiposTelefone
        Return BuscarPorDescricao("Celular")
    End Function

    Public Function BuscarTipoTelefoneResidencial() As TiposTelefone
        Return BuscarPorDescricao("Residencial")
    End Function

    Public Function BuscarTipoTelefoneComercial() As TiposTelefone
        Return BuscarPorDescricao("Comercial")
    End Function

    Private Function BuscarPorDescricao(pDescricao As String) As TiposTelefone
        Return Tabela.FirstOrDefault(Function(o) o.Descricao = pDescricao)
    End Function

End Class
