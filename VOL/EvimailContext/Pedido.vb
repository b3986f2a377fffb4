Namespace EvimailContext

    ''' <summary>
    ''' Pedido de serviços do usuário; está pago quando tem um PedidoPagamento.
    ''' </summary>
    Public Class Pedido
        ''' <summary>
        ''' Order queries treat the highest CodPedido as the latest order.
        ''' </summary>
        <Key> Public Property CodPedido As Integer
        Public Property CodUsuario As Integer
        Public Property DataAlteracao As Date
        <ForeignKey("CodPedido")> Public Overridable Property PedidoItens As New List(Of PedidoIten)
        ''' <summary>
        ''' An order counts as paid when this list has any row.
        ''' </summary>
        <ForeignKey("CodPedido")> Public Overridable Property PedidoPagamentos As New List(Of PedidoPagamento)
        <ForeignKey("CodUsuario")> Public Overridable Property Usuario As Usuario
    End Class

    Public Class PedidoPagamento
        <Key> Public Property CodPedidoPagamento As Integer
        Public Property CodPedido As Integer
    End Class

    Public Class PedidoIten
        <Key> Public Property CodPedidoItem As Integer
        ''' <summary>
        ''' Ties the item to its order; dalPedidoItem toggles IndAtivo on all items of one order at
        ''' once.
        ''' </summary>
        Public Property CodPedido As Integer
        Public Property CodServico As Integer
        Public Property DataAlteracao As Date
        Public Property RenovarServico As Boolean
        Public Property IndAtivo As Boolean
        ''' <summary>
        ''' The service's QtdEmails gives the credits this item adds when its type is CreditoEmail.
        ''' </summary>
        <ForeignKey("CodServico")> Public Overridable Property Servico As Servico
    End Class

    Public Class Servico
        <Key> Public Property CodServico As Integer
        ''' <summary>
        ''' Holds EnumTipoServico values: 1 Periodo, 2 CreditoEmail.
        ''' </summary>
        Public Property CodTipoServico As Integer
        ''' <summary>
        ''' RetornaPrecosPorTipoServico sorts ascending by this.
        ''' </summary>
        Public Property Preco As Decimal
        Public Property QtdEmails As Integer
    End Class

    Public Class TiposServico
        ''' <summary>
        ''' Rows 1 and 2 are seeded from EnumTipoServico by EvimailDataContext.
        ''' </summary>
        <Key> Public Property CodTipoServico As Integer
        Public Property Descricao As String
    End Class

End Namespace
