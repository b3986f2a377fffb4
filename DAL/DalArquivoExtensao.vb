''' <summary>
''' Returns the extension text stored under a key, or Nothing when no row has that key.
''' </summary>
Public Class DalArquivoExtensao
    Inherits DalGenerics(Of ArquivoExtensao)

    Public Function RetornaExtensao(pCodExtensao As Integer) As String
        Return BuscarPorIdentificador(pCodExtensao)?.Extensao
    End Function

End Class
