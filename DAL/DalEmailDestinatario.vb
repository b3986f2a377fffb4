''' <summary>
''' Returns just the address strings of one e-mail's recipients, as an empty list when it has none.
''' </summary>
Public Class DalEmailDestinatario
    Inherits DalGenerics(Of EmailDestinatario)

    Public Function RetornarDestinatariosPorEmail(pCodEmail As Integer) As List(Of String)
        Return Tabela.Where(Function(o) o.CodEmail = pCodEmail).Select(Function(o) o.EnderecoEmail).ToList()
    End Function

End Class
