Public Class dalPedidoItem
    Inherits DalGenerics(Of PedidoIten)

    ''' <summary>
    ''' Ativa ou desativa todos os itens do pedido, e grava.
    ''' </summary>
    Public Sub AlterarIndAtivo(pCodPedido As String, ativo As Boolean)
        For Each oItem In Tabela.Where(Function(o) o.CodPedido = CInt(pCodPedido)).ToList()
            oItem.IndAtivo = ativo
        Next
        SubmitChanges()
    End Sub

End Class
