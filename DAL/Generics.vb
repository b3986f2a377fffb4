''' <summary>
''' Base dos Dal de manutenção: cada alteração é gravada na hora.
''' </summary>
Public Class Generics

    Protected ReadOnly Property Contexto As EvimailDataContext = EvimailDataContext.Atual

    Public Sub Incluir(entity As Object)
        Contexto.Add(entity)
        Contexto.SaveChanges()
    End Sub

    Public Sub Atualizar(entity As Object)
        If Contexto.Entry(entity).State = EntityState.Detached Then Contexto.Update(entity)
        Contexto.SaveChanges()
    End Sub

    ''' <summary>
    ''' Exclui as linhas de T que atendem ao predicado.
    ''' </summary>
    Public Sub Excluir(Of T As Class)(entity As T, predicate As Expression(Of Func(Of T, Boolean)))
        Contexto.Set(Of T)().RemoveRange(Contexto.Set(Of T)().Where(predicate))
        Contexto.SaveChanges()
    End Sub

End Class
