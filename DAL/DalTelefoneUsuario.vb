''' <summary>
''' Lists every phone row of one user, or an empty list when the user has none.
''' </summary>
Public Class DalTelefoneUsuario
    Inherits DalGenerics(Of TelefonesUsuario)

    Public Function ObterTelefonesPorUsuario(pCodUsuario As Integer) As List(Of TelefonesUsuario)
        Return Tabela.Where(Function(o) o.CodUsuario = pCodUsuario).ToList()
    End Function

End Class
