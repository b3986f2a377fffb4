Imports BLL
Imports VOL.Enumeracao

''' <summary>
''' Every test makes its own addresses and logins from NovoCodigo. Searches, counts and mailbox
''' lookups on the shared database and SMTP test server then only meet this test's data.
''' </summary>
Public Class EmailTestes

    ''' <summary>
    ''' The Assert.Same checks below expect rows written by other Bll instances on the same thread
    ''' to come back as the very same objects. LidoDoBanco is used where a fresh read from the
    ''' database is wanted instead.
    ''' </summary>
    Private ReadOnly oBllEmail As New BllEmail()
    Private ReadOnly oBllUsuario As New BllUsuario()

    <Fact>
    Public Sub ReenviarEmailUsaOHtmlSenaoOTextoSenaoTraco()
        ' A unique destination means Mensagem and Corpo only find the three resends made here.
        ' They are told apart by subject.
        Dim strDestino = NovoCodigo() & "@example.com"
        Dim oComHtml = NovoEmail(0, "Com html", pRemetente:="autor@example.com", pConteudo:=New EmailConteudo With {.ConteudoHtml = "<b>html</b>", .ConteudoTexto = "texto"})
        Dim oSoTexto = NovoEmail(0, "So texto", pConteudo:=New EmailConteudo With {.ConteudoHtml = "", .ConteudoTexto = "texto"})
        Dim oSemConteudo = NovoEmail(0, "Sem conteudo")
        For Each oEmail In {oComHtml, oSoTexto, oSemConteudo}
            ' Each stored email is sent again to strDestino, and each call is expected to return
            ' True.
            Assert.True(oBllEmail.ReenviarEmail(oEmail.CodEmail, strDestino))
        Next
        Dim oMensagem = Mensagem(strDestino, "Com html")
        ' With both HTML and text content present, the HTML is what gets sent.
        Assert.Equal("<b>html</b>", oMensagem.MessageParts(0).BodyData)
        ' The resend keeps the stored sender as From and also sets it as Reply-To.
        Assert.Equal("autor@example.com", oMensagem.FromAddress.Address)
        Assert.Equal("autor@example.com", oMensagem.Headers("Reply-To"))
        ' An empty ConteudoHtml falls back to ConteudoTexto, and an email with no EmailConteudo at
        ' all is sent with a single dash as its body.
        Assert.Equal("texto", Corpo(strDestino, "So texto"))
        Assert.Equal("-", Corpo(strDestino, "Sem conteudo"))
        ' A code with no stored email gives False rather than an exception.
        Assert.False(oBllEmail.ReenviarEmail(-1, strDestino))
    End Sub

    <Fact>
    Public Sub ConfirmarLeituraRegistraEAvisaORemetente()
        Dim strRemetente = NovoCodigo() & "@example.com"
        ' NovoEmail's default list holds one address, so index 0 is the only recipient.
        Dim intCodigo = NovoEmail(0, "Lido", pRemetente:=strRemetente).EmailDestinatarios(0).CodEmailDestinatario
        Dim oBll As New BllEmailDestinatario()
        ' The two flags are content read (True) and attachments read (False). The last two
        ' arguments become the body and subject of the notice mailed to the original sender.
        Assert.True(oBll.ConfirmarLeitura(intCodigo, True, False, "aviso", "Leitura"))
        Dim oLido = LidoDoBanco(Function() oBll.BuscarPorIdentificador(intCodigo))
        ' Content reading also marks the message as received and stamps DataRecebimento. The
        ' attachment fields stay unset because the second flag was False.
        Assert.True(oLido.IndRecebimento AndAlso oLido.DataRecebimento.HasValue AndAlso oLido.IndLeituraConteudo.Value)
        Assert.False(oLido.IndLeituraAnexos OrElse oLido.DataLeituraAnexos.HasValue)
        Dim oMensagem = Mensagem(strRemetente, "Leitura")
        Assert.Equal("aviso", oMensagem.MessageParts(0).BodyData)
        ' The notice is sent from a fixed system address, not from the reader's address.
        Assert.Equal("evimail@example.com", oMensagem.FromAddress.Address)

        'A segunda leitura mantém a data da primeira
        Assert.True(oBll.ConfirmarLeitura(intCodigo, True, True, "aviso", "Leitura"))
        Dim oRelido = LidoDoBanco(Function() oBll.BuscarPorIdentificador(intCodigo))
        ' The second call must not overwrite DataLeituraConteudo, but it does set the attachment
        ' flag and date that the first call left empty.
        Assert.Equal(oLido.DataLeituraConteudo, oRelido.DataLeituraConteudo)
        Assert.True(oRelido.IndLeituraAnexos AndAlso oRelido.DataLeituraAnexos.HasValue)
        ' An unknown recipient code returns False.
        Assert.False(oBll.ConfirmarLeitura(-1, True, True, "aviso", "Leitura"))
    End Sub

    <Fact>
    Public Sub BuscasPorIdentificador()
        ' The comma list is split by NovoEmail into two recipient rows, and pComAnexo adds one
        ' empty attachment row.
        Dim oEmail = NovoEmail(0, "Busca", pComAnexo:=True, pDestinatarios:="um@example.com,dois@example.com")
        Dim oSolicitacao As New EnvioSolicitacao With {.Identificador = Guid.NewGuid()}
        Dim oExtensao As New ArquivoExtensao With {.Extensao = ".pdf"}
        With New BllEnvioSolicitacao()
            .Incluir(oSolicitacao)
            .SubmitChanges()
            Assert.Same(oSolicitacao, .BuscarPorIdentificador(oSolicitacao.CodEnvioSolicitacao))
            ' The same solicitation is reachable both by its numeric code and by the text form of
            ' its Guid.
            Assert.Same(oSolicitacao, .ObterEnvioSolicitacaoPorGuid(oSolicitacao.Identificador.ToString()))
        End With
        With New BllArquivoExtensao()
            .Incluir(oExtensao)
            .SubmitChanges()
            Assert.Equal(".pdf", .RetornaExtensao(oExtensao.CodArquivoExtensao))
            ' An extension code that does not exist returns Nothing.
            Assert.Null(.RetornaExtensao(-1))
        End With
        Assert.Same(oEmail, oBllEmail.BuscarPorIdentificador(oEmail.CodEmail))
        Assert.Same(oEmail.EmailAnexos(0), New BllEmailAnexo().BuscaPeloIdentificador(oEmail.EmailAnexos(0).CodEmailAnexo))
        Assert.Same(oEmail.EmailDestinatarios(1), New BllEmailDestinatario().BuscarPorIdentificador(oEmail.EmailDestinatarios(1).CodEmailDestinatario))
        ' The returned order is not fixed, so the list is sorted descending. "um" sorts after
        ' "dois", which gives the expected pair.
        Assert.Equal({"um@example.com", "dois@example.com"}, New BllEmailDestinatario().RetornarDestinatariosPorEmail(oEmail.CodEmail).OrderDescending())
    End Sub

    <Fact>
    Public Sub QuantidadesEEnviados()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        ' The counts are global and returned as strings. The test records them first and expects
        ' +2 emails and +1 attachment, whatever other tests stored.
        Dim intEmails = CInt(oBllEmail.ObterQuantidadeEmails())
        Dim intAnexos = CInt(oBllEmail.ObterQuantidadeEmailAnexos())
        Dim oEnviado = NovoEmail(intCodUsuario, "Enviado", pComAnexo:=True)
        NovoEmail(intCodUsuario, "Recebido", pEnviado:=False)
        Assert.Equal((intEmails + 2).ToString(), oBllEmail.ObterQuantidadeEmails())
        Assert.Equal((intAnexos + 1).ToString(), oBllEmail.ObterQuantidadeEmailAnexos())
        ' Only the email with IndEnviado True counts as sent. "Recebido" is left out.
        Assert.Equal({oEnviado}, oBllEmail.ObterEmailsEnviadosPorUsuario(intCodUsuario))
        ' ObterTodosEmailsEnviados is empty while the user has no order. Once an unpaid order
        ' exists, the same sent email shows up.
        Assert.Empty(oBllUsuario.ObterTodosEmailsEnviados(intCodUsuario))
        NovoPedido(intCodUsuario, False)
        Assert.Equal({oEnviado}, oBllUsuario.ObterTodosEmailsEnviados(intCodUsuario))
    End Sub

    ''' <summary>
    ''' Os assuntos achados pelo BuscarEmail, do mais novo ao mais antigo; Nothing não filtra.
    ''' </summary>
    Private Function Buscar(pCodUsuario As Integer, Optional pDirecao As EnumDirecaoEmail? = Nothing, Optional pRemetente As String = Nothing, Optional pDestinatario As String = Nothing,
                            Optional pAssunto As String = Nothing, Optional pAnexos As EnumStatusAnexoEmail? = Nothing, Optional pStatus As EnumStatusEmail? = Nothing, Optional pDataInicial As Date? = Nothing,
                            Optional pDataFinal As Date? = Nothing, Optional pPagina As Integer = 1, Optional ByRef pRegistros As Integer = 0) As String
        ' The page size is fixed at 3. pRegistros is ByRef and receives the total number of
        ' matches before paging.
        Return String.Join(",", oBllUsuario.BuscarEmail(pCodUsuario, pDirecao, pRemetente, pDestinatario, pAssunto, pAnexos,
                                                         pStatus, pDataInicial, pDataFinal, pPagina, 3, pRegistros).Select(Function(o) o.Assunto))
    End Function

    ''' <summary>
    ''' Builds four emails with rising DataEnvio: Alfa, Beta, Gama, Delta. Beta is the only unsent
    ''' one and the only one with two recipients. Alfa and Delta carry attachments, and Alfa, Gama
    ''' and Delta share one sender.
    ''' </summary>
    Private Function NovaCaixa() As Integer
        Dim intCodUsuario = NovoUsuario().CodUsuario
        NovoEmail(intCodUsuario, "Alfa", pStatus:=EnumStatusEmail.Enviado, pDataEnvio:=#1/10/2026#, pComAnexo:=True, pDestinatarios:="x1@example.com", pRemetente:="a@example.com")
        NovoEmail(intCodUsuario, "Beta", pEnviado:=False, pStatus:=EnumStatusEmail.Recebendo, pDataEnvio:=#2/10/2026#, pDestinatarios:="x2@example.com,y@example.com", pRemetente:="b@example.com")
        NovoEmail(intCodUsuario, "Gama", pStatus:=EnumStatusEmail.ErroEnderecamento, pDataEnvio:=#3/10/2026#, pDestinatarios:="x2@example.com", pRemetente:="a@example.com")
        NovoEmail(intCodUsuario, "Delta", pStatus:=EnumStatusEmail.Erro, pDataEnvio:=#4/10/2026#, pComAnexo:=True, pRemetente:="a@example.com")
        Return intCodUsuario
    End Function

    <Fact>
    Public Sub BuscarEmailFiltraEPagina()
        Dim intCodUsuario = NovaCaixa()
        Dim intRegistros As Integer
        ' Results are newest first, so page 1 of 3 holds Delta, Gama and Beta, while the total
        ' still counts all 4.
        Assert.Equal("Delta,Gama,Beta", Buscar(intCodUsuario, pRegistros:=intRegistros))
        Assert.Equal(4, intRegistros)
        ' Page 2 holds the one email left over from the first page.
        Assert.Equal("Alfa", Buscar(intCodUsuario, pPagina:=2))
        ' EnviadoEEncaminhado returns the three sent emails, and Encaminhado returns only the
        ' unsent Beta.
        Assert.Equal("Delta,Gama,Alfa", Buscar(intCodUsuario, pDirecao:=EnumDirecaoEmail.EnviadoEEncaminhado))
        Assert.Equal("Beta", Buscar(intCodUsuario, pDirecao:=EnumDirecaoEmail.Encaminhado))
        Assert.Equal("Beta", Buscar(intCodUsuario, pRemetente:="b@"))
        ' Sender, recipient and subject match on substrings. "x2" hits Beta and Gama, and "lf"
        ' hits only Alfa.
        Assert.Equal("Gama,Beta", Buscar(intCodUsuario, pDestinatario:="x2"))
        Assert.Equal("Alfa", Buscar(intCodUsuario, pAssunto:="lf"))
        Assert.Equal("Delta,Alfa", Buscar(intCodUsuario, pAnexos:=EnumStatusAnexoEmail.ComAnexo))
        Assert.Equal("Gama,Beta", Buscar(intCodUsuario, pAnexos:=EnumStatusAnexoEmail.SemAnexo))
        Assert.Equal("Alfa", Buscar(intCodUsuario, pStatus:=EnumStatusEmail.Enviado))
        ' The Erro filter also returns Gama, whose status is ErroEnderecamento. The Recebendo
        ' filter returns Gama as well as Beta.
        Assert.Equal("Delta,Gama", Buscar(intCodUsuario, pStatus:=EnumStatusEmail.Erro))
        Assert.Equal("Gama,Beta", Buscar(intCodUsuario, pStatus:=EnumStatusEmail.Recebendo))
        Assert.Equal("Gama", Buscar(intCodUsuario, pStatus:=EnumStatusEmail.ErroEnderecamento))
        ' The range covers only Beta's and Gama's send dates, so the total drops to 2.
        Assert.Equal("Gama,Beta", Buscar(intCodUsuario, pDataInicial:=#2/1/2026#, pDataFinal:=#3/31/2026#, pRegistros:=intRegistros))
        Assert.Equal(2, intRegistros)
    End Sub

    <Fact>
    Public Sub BuscarEmailDestinatarioIndividualDaUmaLinhaPorDestinatario()
        Dim intCodUsuario = NovaCaixa()
        ' Adds a fifth, newest email with status Enviando and the single default recipient.
        NovoEmail(intCodUsuario, "Epsilon", pStatus:=EnumStatusEmail.Enviando, pDataEnvio:=#5/10/2026#)
        ' Takes integer codes for direction, attachments and status, where 0 leaves that filter
        ' off, and reads page 1 of 10. Each row becomes subject:recipient-local-part.
        Dim Buscar = Function(pDirecao As Integer, pAnexos As Integer, pStatus As Integer, pDestinatario As String) String.Join(",", oBllUsuario.BuscarEmailDestinatarioIndividual(
                         intCodUsuario, pDirecao, Nothing, pDestinatario, Nothing, pAnexos, pStatus, Nothing, Nothing, 1, 10).Select(Function(o) o.Assunto & ":" & o.EnderecoEmail.Split("@"c)(0)))
        Dim intRegistros As Integer
        ' Five emails give 6 rows because Beta has one row per recipient. With a page size of 5,
        ' page 2 holds the single sixth row.
        Assert.Single(oBllUsuario.BuscarEmailDestinatarioIndividual(intCodUsuario, 0, Nothing, Nothing, Nothing, 0, 0, Nothing, Nothing, 2, 5, intRegistros))
        Assert.Equal(6, intRegistros)
        Assert.Equal("Epsilon:destino,Delta:destino,Gama:x2,Alfa:x1", Buscar(1, 0, 0, Nothing))
        Assert.Equal("Beta:x2,Beta:y", Buscar(2, 0, 0, Nothing))
        ' A recipient filter keeps only the matching recipient's row, so Beta's "y" row is
        ' dropped.
        Assert.Equal("Gama:x2,Beta:x2", Buscar(0, 0, 0, "x2"))
        Assert.Equal("Delta:destino,Alfa:x1", Buscar(0, 1, 0, Nothing))
        ' Attachment code 1 keeps emails with attachments and 2 keeps those without, with Beta
        ' still yielding two rows.
        Assert.Equal("Epsilon:destino,Gama:x2,Beta:x2,Beta:y", Buscar(0, 2, 0, Nothing))
        ' Status codes 1 to 4 pick Epsilon, Alfa, Delta with Gama, and Gama with Beta
        ' respectively.
        Assert.Equal("Epsilon:destino", Buscar(0, 0, 1, Nothing))
        Assert.Equal("Alfa:x1", Buscar(0, 0, 2, Nothing))
        Assert.Equal("Delta:destino,Gama:x2", Buscar(0, 0, 3, Nothing))
        Assert.Equal("Gama:x2,Beta:x2,Beta:y", Buscar(0, 0, 4, Nothing))
    End Sub

    <Fact>
    Public Sub SaldoContaCreditosDePedidosPagosMenosEnviados()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        ' The paid order holds 100 email credits plus a period service. The unpaid order's 50
        ' credits must not count.
        NovoPedido(intCodUsuario, True, NovoServico(EnumTipoServico.CreditoEmail, 100), NovoServico(EnumTipoServico.Periodo, 30))
        NovoPedido(intCodUsuario, False, NovoServico(EnumTipoServico.CreditoEmail, 50))
        NovoEmail(intCodUsuario, "Um")
        NovoEmail(intCodUsuario, "Dois")
        NovoEmail(intCodUsuario, "Recebido", pEnviado:=False)
        Dim oSaldo = oBllUsuario.SaldoPorUsuario(intCodUsuario)
        ' Credits come only from credit services in paid orders, which gives 100. Sent counts only
        ' IndEnviado emails, which gives 2. The balance is 100 − 2 = 98.
        Assert.Equal({100, 2, 98}, {oSaldo.QtdCreditos, oSaldo.QtdEnviados, oSaldo.Saldo})
    End Sub

    <Fact>
    Public Sub PedidoAtualEEnviadosNele()
        Dim intCodUsuario = NovoUsuario().CodUsuario
        ' With no paid order, the current order is Nothing and both the list and the count are
        ' empty or zero rather than failing.
        Assert.Null(oBllUsuario.ObterPedidoAtual(intCodUsuario))
        Assert.Empty(oBllUsuario.ObterEmailsEnviadosPedidoAtual(intCodUsuario))
        Assert.Equal(0, oBllUsuario.ObterQuantidadeEmailsEnviadosPedidoAtual(intCodUsuario))
        Dim oAnterior = NovoPedido(intCodUsuario, True)
        Dim oAtual = NovoPedido(intCodUsuario, True)
        ' The later unpaid order must not become the current one. The expected current order is
        ' the last paid one, oAtual.
        NovoPedido(intCodUsuario, False)
        NovoEmail(intCodUsuario, "Anterior", pCodPedido:=oAnterior.CodPedido)
        Dim oEnviado = NovoEmail(intCodUsuario, "Atual", pCodPedido:=oAtual.CodPedido)
        NovoEmail(intCodUsuario, "Recebido", pEnviado:=False, pCodPedido:=oAtual.CodPedido)
        Assert.Same(oAtual, oBllUsuario.ObterPedidoAtual(intCodUsuario))
        ' Only the sent email tied to oAtual counts. "Anterior" belongs to the earlier order and
        ' "Recebido" is unsent.
        Assert.Equal({oEnviado}, oBllUsuario.ObterEmailsEnviadosPedidoAtual(intCodUsuario))
        Assert.Equal(1, oBllUsuario.ObterQuantidadeEmailsEnviadosPedidoAtual(intCodUsuario))
    End Sub

End Class
