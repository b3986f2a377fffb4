''' <summary>
''' Finds a state by its exact name or by its exact acronym, returning the first match the database
''' gives or Nothing.
''' </summary>
Public Class DalEstado
    Inherits DalGenerics(Of Estado)

    Public Function BuscarPorNome(pNomeEstado As String) As Estado
        Return Tabela.FirstOrDefault(Function(o) o.NomeEstado = pNomeEstado)
    End Function

    Public Function BuscarPorSigla(pSiglaEstado As String) As Estado
        Return Tabela.FirstOrDefault(Function(o) o.SiglaEstado = pSiglaEstado)
    End Function

End Class
