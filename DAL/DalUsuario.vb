Imports VOL.Enumeracao

''' <summary>
''' Queries about site users and their e-mails, orders and balance. It creates DalPedido, DalEmail
''' and DalUsuarioEmails objects on the spot. All of them take the thread's shared context, so their
''' IQueryables can be joined into this class's own queries.
''' </summary>
Public Class DalUsuario
    Inherits DalGenerics(Of Usuario)

    Public Function ObterUsuarioPorGuid(pStrGuid As String) As Usuario
        ' Guid.Parse throws when the text is Nothing or is not a valid Guid, before any query
        ' runs.
        Dim guidConfirmacao As Guid = Guid.Parse(pStrGuid)
        ' Users without a ConfirmacaoCadastro row never match.
        Return Tabela.FirstOrDefault(Function(o) o.ConfirmacaoCadastro.Identificador = guidConfirmacao)
    End Function

    Public Function ObterUsuarioPorEmailTitular(pEmail As String) As Usuario
        ' Only an address flagged IndTitular counts. A user whose matching address is secondary is
        ' not found here.
        Return Tabela.FirstOrDefault(Function(o) o.UsuarioEmails.Any(Function(e) e.EnderecoEmail = pEmail AndAlso e.IndTitular))
    End Function

    Public Function ObterUsuarioPorEmail(pEmail As String) As Usuario
        ' Any registered address matches, whether titular or not and active or not. If several
        ' users share it, FirstOrDefault has no ordering, so which user comes back is not fixed.
        Return Tabela.FirstOrDefault(Function(o) o.UsuarioEmails.Any(Function(e) e.EnderecoEmail = pEmail))
    End Function

    Public Function ObterUsuarioPorCPF(pCPF As String) As Usuario
        ' Users with no UsuarioPF row never match; the same holds for UsuarioPJ below.
        Return Tabela.FirstOrDefault(Function(o) o.UsuarioPF.CPF = pCPF)
    End Function

    Public Function ObterUsuarioPorCNPJ(pCNPJ As String) As Usuario
        Return Tabela.FirstOrDefault(Function(o) o.UsuarioPJ.CNPJ = pCNPJ)
    End Function

    Public Function ObterUsuarioPorLogin(pLogin As String) As Usuario
        Return Tabela.FirstOrDefault(Function(o) o.Login = pLogin)
    End Function

    ''' <summary>
    ''' O usuário com esse login e essa senha (comparada cifrada), ou Nothing.
    ''' </summary>
    Public Function EfetuarLogin(pLogin As String, pSenha As String) As Usuario
        ' The plain password is encrypted before the query, so the database compares it with the
        ' encrypted form stored in Senha.
        Dim strSenha As String = New Marlin.Criptografia.Marlin.DESCrypt().Encrypt(pSenha)
        Return Tabela.FirstOrDefault(Function(o) o.Login = pLogin AndAlso o.Senha = strSenha)
    End Function

    ''' <summary>
    ''' Créditos comprados em pedidos pagos de serviços de crédito, e-mails enviados e a diferença.
    ''' </summary>
    Public Function SaldoPorUsuario(pCodUsuario As Integer) As procSaldoPorUsuarioResult
        ' Nothing runs here. The returned IQueryable comes from the same thread context and is
        ' folded into the next query as a subquery.
        Dim pedidosPagos = New DalPedido().PedidosPagos(pCodUsuario)
        ' Counts each item of a paid order whose service is CreditoEmail by that service's
        ' QtdEmails. Example: paid items for services of 500 and 1000 e-mails give 1500, while
        ' Periodo items add nothing.
        Dim intCreditos As Integer = Contexto.Set(Of PedidoIten)().Where(Function(i) pedidosPagos.Any(Function(p) p.CodPedido = i.CodPedido) AndAlso i.Servico.CodTipoServico = EnumTipoServico.CreditoEmail).Sum(Function(i) i.Servico.QtdEmails)
        ' Every e-mail of the user with IndEnviado set counts. The rows are loaded into a list and
        ' then counted in memory.
        Dim intEnviados As Integer = ObterTodosEmailsEnviados(pCodUsuario).Count
        ' Example: 1500 credits and 300 sent give Saldo 1200. Saldo goes negative when more were
        ' sent than bought.
        Return New procSaldoPorUsuarioResult With {.QtdCreditos = intCreditos, .QtdEnviados = intEnviados, .Saldo = intCreditos - intEnviados}
    End Function

    Public Function BuscarEmail(pCodUsuario As Integer, pEnviado As Boolean?, pRecebido As Boolean?, pRemetente As String, pDestinatario As String, pAssunto As String, pComAnexo As Boolean?, pSemAnexo As Boolean?, pStatusEnviado As Boolean?, pErro As Boolean?, pRecebendo As Boolean?, pDataInicial As Date?, pDataFinal As Date?, pPagina As Integer, pTamanhoPagina As Integer, ByRef pRegistros As Integer) As List(Of procBuscarEmailResult)
        ' BuscarEmail has no Enviando filter, so Nothing leaves the status unrestricted for it.
        Dim consulta = FiltrarEmails(pCodUsuario, pEnviado, pRecebido, pRemetente, pAssunto, pComAnexo, pSemAnexo, Nothing, pStatusEnviado, pErro, pRecebendo, pDataInicial, pDataFinal)
        ' An e-mail matches once even when several of its recipients contain the text.
        If Not String.IsNullOrEmpty(pDestinatario) Then consulta = consulta.Where(Function(o) o.EmailDestinatarios.Any(Function(d) d.EnderecoEmail.Contains(pDestinatario)))
        ' pRegistros gets the total number of matches before paging, which callers can use to
        ' count pages.
        pRegistros = consulta.Count()
        ' Pages start at 1. Example: page 3 with size 20 skips 40 rows and returns rows 41 to 60,
        ' newest DataEnvio first.
        Return consulta.OrderByDescending(Function(o) o.DataEnvio).Skip((pPagina - 1) * pTamanhoPagina).Take(pTamanhoPagina).Select(Function(o) New procBuscarEmailResult With {.CodEmail = o.CodEmail, .Assunto = o.Assunto, .EmailRemetente = o.EmailRemetente, .DataEnvio = o.DataEnvio, .CodStatusEmail = o.CodStatusEmail}).ToList()
    End Function

    ''' <summary>
    ''' Como BuscarEmail, uma linha por destinatário.
    ''' </summary>
    Public Function BuscarEmailDestinatarioIndividual(pCodUsuario As Integer, pEnviado As Boolean?, pRecebido As Boolean?, pRemetente As String, pDestinatario As String, pAssunto As String, pSemAnexo As Boolean?, pComAnexo As Boolean?, pStatusEnviado As Boolean?, pEnviando As Boolean?, pErro As Boolean?, pRecebendo As Boolean?, pDataInicial As Date?, pDataFinal As Date?, pPagina As Integer, pTamanhoPagina As Integer, ByRef pRegistros As Integer) As List(Of procBuscarEmailDestinatarioIndividualResult)
        Dim destinatarios = Contexto.Set(Of EmailDestinatario)().AsQueryable()
        ' The recipient text filter is applied to recipients before the join, so only matching
        ' recipients produce rows.
        If Not String.IsNullOrEmpty(pDestinatario) Then destinatarios = destinatarios.Where(Function(d) d.EnderecoEmail.Contains(pDestinatario))
        ' The join yields one row per recipient. An e-mail with three recipients gives three rows,
        ' and an e-mail with no recipient rows disappears.
        Dim consulta = FiltrarEmails(pCodUsuario, pEnviado, pRecebido, pRemetente, pAssunto, pComAnexo, pSemAnexo, pEnviando, pStatusEnviado, pErro, pRecebendo, pDataInicial, pDataFinal).Join(destinatarios, Function(o) o.CodEmail, Function(d) d.CodEmail, Function(o, d) New With {o, d})
        ' Counts recipient rows, not distinct e-mails.
        pRegistros = consulta.Count()
        ' Recipient key breaks ties between rows with the same DataEnvio, giving a fixed order so
        ' consecutive pages neither repeat nor skip rows.
        Return consulta.OrderByDescending(Function(x) x.o.DataEnvio).ThenBy(Function(x) x.d.CodEmailDestinatario).Skip((pPagina - 1) * pTamanhoPagina).Take(pTamanhoPagina).Select(Function(x) New procBuscarEmailDestinatarioIndividualResult With {.CodEmail = x.o.CodEmail, .Assunto = x.o.Assunto, .EmailRemetente = x.o.EmailRemetente, .DataEnvio = x.o.DataEnvio, .CodStatusEmail = x.o.CodStatusEmail, .CodEmailDestinatario = x.d.CodEmailDestinatario, .EnderecoEmail = x.d.EnderecoEmail}).ToList()
    End Function

    ''' <summary>
    ''' E-mails do usuário; filtro Nothing, False ou vazio não restringe.
    ''' </summary>
    Private Function FiltrarEmails(pCodUsuario As Integer, pEnviado As Boolean?, pRecebido As Boolean?, pRemetente As String, pAssunto As String, pComAnexo As Boolean?, pSemAnexo As Boolean?, pEnviando As Boolean?, pStatusEnviado As Boolean?, pErro As Boolean?, pRecebendo As Boolean?, pDataInicial As Date?, pDataFinal As Date?) As IQueryable(Of Email)
        Dim consulta = Contexto.Set(Of Email)().Where(Function(o) o.CodUsuario = pCodUsuario)
        ' Nothing counts as False. Enviado True with Recebido Nothing keeps only IndEnviado rows,
        ' and Recebido alone keeps only the others. Both True, or both unset, adds no direction
        ' filter.
        Dim blnEnviado As Boolean = pEnviado.GetValueOrDefault()
        'Só enviados ou só recebidos quando apenas uma das direções é pedida
        If blnEnviado Xor pRecebido.GetValueOrDefault() Then consulta = consulta.Where(Function(o) o.IndEnviado = blnEnviado)
        ' Substring match, done in the database; the same holds for Assunto below.
        If Not String.IsNullOrEmpty(pRemetente) Then consulta = consulta.Where(Function(o) o.EmailRemetente.Contains(pRemetente))
        If Not String.IsNullOrEmpty(pAssunto) Then consulta = consulta.Where(Function(o) o.Assunto.Contains(pAssunto))
        ' A Nothing nullable acts as False in If. Filters stack with AND, so ComAnexo and SemAnexo
        ' together match no e-mail.
        If pComAnexo Then consulta = consulta.Where(Function(o) o.EmailAnexos.Any())
        If pSemAnexo Then consulta = consulta.Where(Function(o) Not o.EmailAnexos.Any())
        If pEnviando Then consulta = consulta.Where(Function(o) o.CodStatusEmail = EnumStatusEmail.Enviando)
        If pStatusEnviado Then consulta = consulta.Where(Function(o) o.CodStatusEmail = EnumStatusEmail.Enviado)
        ' Erro covers two status codes. ErroEnderecamento is also matched by the Recebendo filter
        ' on the next line.
        If pErro Then consulta = consulta.Where(Function(o) o.CodStatusEmail = EnumStatusEmail.Erro OrElse o.CodStatusEmail = EnumStatusEmail.ErroEnderecamento)
        If pRecebendo Then consulta = consulta.Where(Function(o) o.CodStatusEmail = EnumStatusEmail.Recebendo OrElse o.CodStatusEmail = EnumStatusEmail.ErroEnderecamento)
        ' Both date bounds are inclusive.
        If pDataInicial.HasValue Then consulta = consulta.Where(Function(o) o.DataEnvio >= pDataInicial.Value)
        If pDataFinal.HasValue Then consulta = consulta.Where(Function(o) o.DataEnvio <= pDataFinal.Value)
        Return consulta
    End Function

    Public Function ObterPedidosPosterioresPagos(pCodPedido As Integer, pCodUsuario As Integer) As List(Of Pedido)
        ' Example: pCodPedido 10 returns the user's paid orders 11, 15 and so on, never order 10
        ' itself.
        Return New DalPedido().PedidosPagos(pCodUsuario).Where(Function(o) o.CodPedido > pCodPedido).ToList()
    End Function

    Public Function ObterPedidoAtual(pCodUsuario As Integer) As Pedido
        ' The paid order with the highest CodPedido, or Nothing when the user has no paid order.
        Return New DalPedido().PedidosPagos(pCodUsuario).OrderByDescending(Function(o) o.CodPedido).FirstOrDefault()
    End Function

    Public Function ObterEmailsEnviadosPedidoAtual(pCodPedido As Integer) As List(Of Email)
        ' E-mails with a Nothing CodPedido never match.
        Return Contexto.Set(Of Email)().Where(Function(o) o.CodPedido = pCodPedido AndAlso o.IndEnviado).ToList()
    End Function

    Public Function ObterTodosEmailsEnviados(pCodUsuario As Integer) As List(Of Email)
        Return New DalEmail().ObterEmailsEnviadosPorUsuario(pCodUsuario)
    End Function

    Public Function ObterEnderecosDeEmailPorUsuario(pCodUsuario As Integer) As List(Of UsuarioEmail)
        Return New DalUsuarioEmails().BuscarEmailsRegistradosPorUsuario(pCodUsuario)
    End Function

    Public Function ObterEnderecosDeEmailPorUsuario(pCodUsuario As Integer, pIndAtivo As Boolean) As List(Of UsuarioEmail)
        ' Returns only active or only inactive addresses, depending on pIndAtivo; the other
        ' overload returns both.
        Return Contexto.Set(Of UsuarioEmail)().Where(Function(o) o.CodUsuario = pCodUsuario AndAlso o.IndAtivo = pIndAtivo).ToList()
    End Function

    Public Function ObterUsuarioEmailPorCodUsuarioEmail(pCodUsuarioEmail As Integer) As UsuarioEmail
        Return New DalUsuarioEmails().BuscarPorIdentificador(pCodUsuarioEmail)
    End Function

End Class
