''' <summary>
''' Queries over one user's orders. PedidosPagos returns an IQueryable that has not run yet, so
''' ObterTodosPedidosPagos and DalUsuario can add filters and still run a single database query.
''' ObterUltimoPedido ignores payment, takes the highest CodPedido, and gives Nothing when the user
''' has no orders.
''' </summary>
Public Class DalPedido
    Inherits DalGenerics(Of Pedido)

    ''' <summary>
    ''' Pedidos do usuário que têm pagamento.
    ''' </summary>
    Public Function PedidosPagos(pCodUsuario As Integer) As IQueryable(Of Pedido)
        Return Tabela.Where(Function(o) o.CodUsuario = pCodUsuario AndAlso o.PedidoPagamentos.Any())
    End Function

    Public Function ObterTodosPedidosPagos(pCodUsuario As Integer) As List(Of Pedido)
        Return PedidosPagos(pCodUsuario).ToList()
    End Function

    Public Function ObterUltimoPedido(pCodUsuario As Integer) As Pedido
        Return Tabela.Where(Function(o) o.CodUsuario = pCodUsuario).OrderByDescending(Function(o) o.CodPedido).FirstOrDefault()
    End Function

End Class
