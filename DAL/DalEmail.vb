''' <summary>
''' Returns the total count of every e-mail and of every attachment as text, and lists one user's
''' e-mails with IndEnviado set, filtered in the database.
''' </summary>
Public Class DalEmail
    Inherits DalGenerics(Of Email)

    Public Function ObterQuantidadeEmails() As String
        Return Tabela.Count().ToString()
    End Function

    Public Function ObterQuantidadeEmailAnexos() As String
        Return Contexto.Set(Of EmailAnexo)().Count().ToString()
    End Function

    Public Function ObterEmailsEnviadosPorUsuario(pCodUsuario As Integer) As List(Of Email)
        Return Tabela.Where(Function(o) o.CodUsuario = pCodUsuario AndAlso o.IndEnviado).ToList()
    End Function

End Class
