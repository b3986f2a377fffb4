Imports BLL
Imports VOL.Enumeracao

Public Class PedidoTestes

    Private ReadOnly oBllPedido As New BllPedido()

    <Fact>
    Public Sub InserirPedidoGravaItensEEnviaConfirmacao()
        Dim oUsuario = NovoUsuario()
        ' A period service with no emails and a credit service with 10 give the order two items.
        Dim oPedido = NovoPedido(oUsuario.CodUsuario, False, NovoServico(EnumTipoServico.Periodo, 0), NovoServico(EnumTipoServico.CreditoEmail, 10))
        ' A fresh read confirms that both items were saved with the order.
        Assert.Equal(2, LidoDoBanco(Function() oBllPedido.BuscarPorIdentificador(oPedido.CodPedido).PedidoItens.Count))
        ' The confirmation goes to the user's first email, with the order code in its subject and
        ' body.
        Assert.Contains(oPedido.CodPedido.ToString(), Corpo(oUsuario.UsuarioEmails(0).EnderecoEmail, "Confirmação do pedido " & oPedido.CodPedido))
    End Sub

    <Fact>
    Public Sub PagamentoTornaOPedidoPago()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        Dim oPago = NovoPedido(intCodUsuario, True)
        Dim oUltimo = NovoPedido(intCodUsuario, False)
        ' Only the paid order is listed, but ObterUltimoPedido still returns the later unpaid one.
        Assert.Equal({oPago.CodPedido}, LidoDoBanco(Function() oBllPedido.ObterTodosPedidosPagos(intCodUsuario).Select(Function(o) o.CodPedido).ToList()))
        Assert.Same(oUltimo, oBllPedido.ObterUltimoPedido(intCodUsuario))
        Assert.Same(oPago, oBllPedido.BuscarPorIdentificador(oPago.CodPedido))
    End Sub

    <Fact>
    Public Sub AtualizarPedidoGravaAAlteracao()
        Dim intCodPedido = NovoPedido(NovoUsuario().CodUsuario, False).CodPedido
        Dim oPedido = oBllPedido.BuscarPorIdentificador(intCodPedido)
        oPedido.DataAlteracao = #1/2/2020#
        ' BllPedido.AtualizarPedido keeps the DataAlteracao the caller set, as the fresh read
        ' shows.
        Assert.True(oBllPedido.AtualizarPedido(oPedido))
        Assert.Equal(#1/2/2020#, LidoDoBanco(Function() oBllPedido.BuscarPorIdentificador(intCodPedido).DataAlteracao))

        Dim oBllManutencao As New BllPedidoManutencao()
        ' BllPedidoManutencao.AtualizarPedido ends with today's date whatever the loaded value
        ' was. Only the date part is compared, so the time of day does not matter.
        Assert.True(oBllManutencao.AtualizarPedido(oBllManutencao.BuscarPorIdentificador(intCodPedido)))
        Assert.Equal(Date.Today, LidoDoBanco(Function() oBllManutencao.BuscarPorIdentificador(intCodPedido).DataAlteracao.Date))
    End Sub

    <Fact>
    Public Sub ItensCancelamDaRenovacaoEMudamDeAtivo()
        Dim oPedido = NovoPedido(NovoUsuario().CodUsuario, False, NovoServico(EnumTipoServico.Periodo, 0), NovoServico(EnumTipoServico.Periodo, 0))
        Dim oBll As New bllPedidoItem()
        ' Re-reads each item in PedidoItens order in a fresh context, so the checks see saved
        ' values.
        Dim Lidos = Function() LidoDoBanco(Function() oPedido.PedidoItens.Select(Function(i) oBll.BuscarPorIdentificador(i.CodPedidoItem)).ToList())
        ' Only the first item is cancelled, and the second keeps the RenovarServico True set by
        ' NovoPedido.
        Assert.True(oBll.CancelarRenovacao(New VOL.EvimailContext.PedidoIten With {.CodPedidoItem = oPedido.PedidoItens(0).CodPedidoItem}))
        Assert.Equal({False, True}, Lidos().Select(Function(i) i.RenovarServico))
        ' An item code with no match gives False.
        Assert.False(oBll.CancelarRenovacao(New VOL.EvimailContext.PedidoIten With {.CodPedidoItem = -1}))
        ' AlterarIndAtivo takes the order code as text and changes every item of that order. The
        ' call without the flag turns them back on.
        oBll.AlterarIndAtivo(oPedido.CodPedido.ToString(), False)
        Assert.Equal({False, False}, Lidos().Select(Function(i) i.IndAtivo))
        oBll.AlterarIndAtivo(oPedido.CodPedido.ToString())
        Assert.Equal({True, True}, Lidos().Select(Function(i) i.IndAtivo))
    End Sub

    <Fact>
    Public Sub PedidosPosterioresPagosPorTipo()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        Dim oPrimeiro = NovoPedido(intCodUsuario, True, NovoServico(EnumTipoServico.Periodo, 0))
        Dim oPeriodo = NovoPedido(intCodUsuario, True, NovoServico(EnumTipoServico.Periodo, 0))
        Dim oCredito = NovoPedido(intCodUsuario, True, NovoServico(EnumTipoServico.CreditoEmail, 10))
        NovoPedido(intCodUsuario, False, NovoServico(EnumTipoServico.CreditoEmail, 10))
        Dim oBll As New BllUsuario()
        ' Later paid orders exclude the reference order itself and the unpaid one. They are sorted
        ' by code because the returned order is not fixed.
        Assert.Equal({oPeriodo, oCredito}, oBll.ObterPedidosPosterioresPagos(oPrimeiro.CodPedido, intCodUsuario).OrderBy(Function(o) o.CodPedido))
        Assert.Equal({oPeriodo}, oBll.ObterPedidosPosterioresPagosTipoPeriodo(oPrimeiro.CodPedido, intCodUsuario))
        ' The period and credit variants split the same later paid orders by service type.
        Assert.Equal({oCredito}, oBll.ObterPedidosPosterioresPagosTipoCredito(oPrimeiro.CodPedido, intCodUsuario))
    End Sub

    <Fact>
    Public Sub ServicosPorTipoECodigo()
        Dim oCaro = NovoServico(EnumTipoServico.CreditoEmail, 10, 99)
        Dim oBarato = NovoServico(EnumTipoServico.CreditoEmail, 10, 1)
        Dim oBll As New BllServico()
        Assert.Same(oCaro, oBll.BuscarPorCodServico(oCaro.CodServico))
        Dim lstTipo = oBll.BuscarPorTipo(EnumTipoServico.CreditoEmail)
        Assert.Contains(oCaro, lstTipo)
        Assert.All(lstTipo, Sub(o) Assert.Equal(CInt(EnumTipoServico.CreditoEmail), o.CodTipoServico))
        Dim lstPrecos = oBll.RetornaPrecosPorTipoServico(EnumTipoServico.CreditoEmail)
        ' Prices are listed lowest first, so the price-1 service comes before the price-99 one.
        Assert.True(lstPrecos.IndexOf(oBarato) < lstPrecos.IndexOf(oCaro))
        Assert.Equal(lstPrecos.OrderBy(Function(o) o.Preco), lstPrecos)
        ' Exactly two service types are expected, in code order.
        Assert.Equal({"Periodo", "CreditoEmail"}, New BllTiposServico().ListarTodos().OrderBy(Function(o) o.CodTipoServico).Select(Function(o) o.Descricao))
    End Sub

End Class
