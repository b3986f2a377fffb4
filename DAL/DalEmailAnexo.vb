''' <summary>
''' Looks up one attachment by key through the inherited Find, giving Nothing when it is absent.
''' </summary>
Public Class DalEmailAnexo
    Inherits DalGenerics(Of EmailAnexo)

    Public Function BuscaPeloIdentificador(pCodEmailAnexo As Integer) As EmailAnexo
        Return BuscarPorIdentificador(pCodEmailAnexo)
    End Function

End Class
