''' <summary>
''' Fetches an order by key for the back office, using the context that Generics holds.
''' </summary>
Public Class DalPedidoManutencao
    Inherits Generics

    Public Function BuscarPorIdentificador(pCodPedido As Integer) As Pedido
        Return Contexto.Set(Of Pedido)().Find(pCodPedido)
    End Function

End Class
