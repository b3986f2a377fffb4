Imports netDumbster.smtp

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Servidor SMTP de teste e o cadastro de usuários usado pelos testes.
''' </summary>
Module Apoio

    Public Smtp As SimpleSmtpServer

    Sub New()
        Smtp = SimpleSmtpServer.Start(25)
    End Sub

    Public Function NovoCodigo() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Cadastra pelo BllUsuario um usuário com um e-mail, um endereço e um telefone; a senha é o login.
    ''' </summary>
    Public Function NovoUsuario(Optional pConteudoEmail As String = "@@USUARIO") As Usuario
        Dim strCodigo = NovoCodigo()
        Dim oUsuario As New Usuario With {.Login = "login" & strCodigo, .Senha = "login" & strCodigo, .NomeCompleto = "Usuario " & strCodigo}
        oUsuario.UsuarioEmails.Add(New UsuarioEmail With {.EnderecoEmail = strCodigo & "@example.com", .IndTitular = True, .IndAtivo = True})
        oUsuario.EnderecosUsuarios.Add(New EnderecosUsuario With {.Complemento = "Sala 1"})
        oUsuario.TelefonesUsuarios.Add(New TelefonesUsuario())
        oUsuario.UsuarioPF = New UsuarioPF With {.CPF = "cpf" & strCodigo}
        oUsuario.UsuarioPJ = New UsuarioPJ With {.CNPJ = "cnpj" & strCodigo}
        Assert.True(New BLL.BllUsuario().IncluirUsuario(oUsuario, "Cadastro", pConteudoEmail, "manchete", "mensagem", "imagens/"))
        Return oUsuario
    End Function

    ''' <summary>
    ''' A última mensagem com esse assunto recebida pelo endereço; espera por ela até 5 s.
    ''' </summary>
    Public Function Mensagem(pEndereco As String, pAssunto As String) As SmtpMessage
        Dim oMensagem As SmtpMessage = Nothing
        Threading.SpinWait.SpinUntil(Function()
                                         oMensagem = Smtp.ReceivedEmail.LastOrDefault(Function(m) m.Subject = pAssunto AndAlso m.ToAddresses.Any(Function(a) a.Address = pEndereco))
                                         Return oMensagem IsNot Nothing
                                     End Function, 5000)
        Return oMensagem
    End Function

    Public Function Corpo(pEndereco As String, pAssunto As String) As String
        Return Mensagem(pEndereco, pAssunto)?.MessageParts(0).BodyData
    End Function

    ''' <summary>
    ''' Grava pelo BllEmail um e-mail do usuário, com um destinatário por endereço da lista.
    ''' </summary>
    Public Function NovoEmail(pCodUsuario As Integer, pAssunto As String, Optional pEnviado As Boolean = True, Optional pStatus As Integer = 2, Optional pDataEnvio As Date = Nothing,
                              Optional pComAnexo As Boolean = False, Optional pDestinatarios As String = "destino@example.com", Optional pRemetente As String = "remetente@example.com",
                              Optional pCodPedido As Integer? = Nothing, Optional pConteudo As EmailConteudo = Nothing) As Email
        Dim oEmail As New Email With {.CodUsuario = pCodUsuario, .Assunto = pAssunto, .IndEnviado = pEnviado, .CodStatusEmail = pStatus, .DataEnvio = If(pDataEnvio = Nothing, Date.Now, pDataEnvio),
                                      .EmailRemetente = pRemetente, .NomeRemetente = "Remetente", .CodPedido = pCodPedido, .EmailConteudo = pConteudo}
        For Each strDestinatario In pDestinatarios.Split(","c)
            oEmail.EmailDestinatarios.Add(New EmailDestinatario With {.EnderecoEmail = strDestinatario})
        Next
        If pComAnexo Then oEmail.EmailAnexos.Add(New EmailAnexo())
        Dim oBll As New BLL.BllEmail()
        oBll.Incluir(oEmail)
        oBll.SubmitChanges()
        Return oEmail
    End Function

    Public Function NovoServico(pTipo As VOL.Enumeracao.EnumTipoServico, pQtdEmails As Integer, Optional pPreco As Decimal = 10) As Servico
        Dim oServico As New Servico With {.CodTipoServico = pTipo, .QtdEmails = pQtdEmails, .Preco = pPreco}
        Dim oBll As New BLL.BllServico()
        oBll.Incluir(oServico)
        oBll.SubmitChanges()
        Return oServico
    End Function

    ''' <summary>
    ''' Grava pelo BllPedido um pedido do usuário com um item por serviço, e o pagamento quando pago.
    ''' </summary>
    Public Function NovoPedido(pCodUsuario As Integer, pPago As Boolean, ParamArray pServicos() As Servico) As Pedido
        Dim oPedido As New Pedido With {.CodUsuario = pCodUsuario, .DataAlteracao = Date.Now}
        For Each oServico In pServicos
            oPedido.PedidoItens.Add(New PedidoIten With {.Servico = oServico, .IndAtivo = True, .RenovarServico = True, .DataAlteracao = Date.Now})
        Next
        Assert.True(New BLL.BllPedido().InserirPedido(oPedido))
        If pPago Then Assert.True(New BLL.BllPedidoPgto().InserirPedidoPgto(New PedidoPagamento With {.CodPedido = oPedido.CodPedido}))
        Return oPedido
    End Function

    ''' <summary>
    ''' Executa a leitura numa outra thread, com um contexto novo: lê o que está gravado no banco.
    ''' </summary>
    Public Function LidoDoBanco(Of T)(pLeitura As Func(Of T)) As T
        Dim oResultado As T
        Dim oThread As New Threading.Thread(Sub() oResultado = pLeitura())
        oThread.Start()
        oThread.Join()
        Return oResultado
    End Function

End Module
