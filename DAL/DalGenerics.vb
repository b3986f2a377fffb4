''' <summary>
''' Acesso genérico à tabela da entidade T. Incluir e Excluir ficam pendentes até o SubmitChanges.
''' </summary>
Public Class DalGenerics(Of T As Class)

    Protected ReadOnly Property Contexto As EvimailDataContext = EvimailDataContext.Atual
    Protected ReadOnly Property Tabela As DbSet(Of T) = Contexto.Set(Of T)()

    Public Function BuscarTodos() As List(Of T)
        Return Tabela.ToList()
    End Function

    Public Function BuscarPorIdentificador(pCodigo As Integer) As T
        Return Tabela.Find(pCodigo)
    End Function

    Public Sub Incluir(entity As T)
        Tabela.Add(entity)
    End Sub

    Public Sub Excluir(entity As T)
        Tabela.Remove(entity)
    End Sub

    Public Function SubmitChanges() As Boolean
        Contexto.SaveChanges()
        Return True
    End Function

End Class
