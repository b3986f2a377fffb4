Imports DAL
Imports VOL
Imports VOL.EvimailContext

''' <summary>
''' Business layer for user records. Lookups are handed to a new DalUsuario per call. The write
''' methods stamp dates, edit the entity graph and then call SubmitChanges. Those write methods
''' catch exceptions, write the message to objLog, and report failure as False, Nothing or an empty
''' list instead of throwing.
''' </summary>
Public Class BllUsuario
    Inherits BllGenerics(Of Usuario)

#Region "Metodos sem regra de negocio"
    ''' <summary>
    ''' Returns whatever DalUsuario finds for the code. AlterarSenha loads the user it changes
    ''' through this method.
    ''' </summary>
    Public Function BuscarPorIdentificador(pCodUsuario As Integer) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.BuscarPorIdentificador(pCodUsuario)
    End Function
#End Region

#Region "Metodos com regra de negocio"
    ''' <summary>
    ''' Registers a new user graph and then emails the confirmation link. Returns True only when
    ''' Incluir and SubmitChanges both return True. Any exception is logged and yields False.
    ''' </summary>
    Public Function IncluirUsuario(pUsuario As Usuario, pAssuntoEmail As String, pConteudoEmail As String, manchete As String, mensagem As String, caminhoImagem As String) As Boolean
        Try
            ' One timestamp is taken once and reused for every child row and the user, so
            ' inclusion and alteration dates match exactly across the whole new graph.
            Dim dateUsu As DateTime = DateTime.Now
            Dim objDESCrypt As New Marlin.Criptografia.Marlin.DESCrypt
            ' Only element 0 of UsuarioEmails gets dates, so at least one email must be present.
            ' An empty collection throws here, and the catch turns that into False.
            pUsuario.UsuarioEmails(0).DataAlteracao = dateUsu
            pUsuario.UsuarioEmails(0).DataInclusao = dateUsu

            ' A user may carry UsuarioPF, UsuarioPJ or neither. Only the ones present are stamped.
            If Not pUsuario.UsuarioPF Is Nothing Then
                pUsuario.UsuarioPF.DataAlteracao = dateUsu
                pUsuario.UsuarioPF.DataInclusao = dateUsu
            End If

            If Not pUsuario.UsuarioPJ Is Nothing Then
                pUsuario.UsuarioPJ.DataAlteracao = dateUsu
                pUsuario.UsuarioPJ.DataInclusao = dateUsu
            End If

            ' The first address is forced to type code 1. Like the email, it must exist or the
            ' method fails through the catch.
            pUsuario.EnderecosUsuarios(0).CodTipoEnd = 1
            pUsuario.EnderecosUsuarios(0).DataAlteracao = dateUsu
            pUsuario.EnderecosUsuarios(0).DataInclusao = dateUsu

            ' An empty Complemento is turned into Nothing, so a blank form field is stored as null
            ' rather than as an empty string. AlterarUsuario does the same.
            If pUsuario.EnderecosUsuarios(0).Complemento = String.Empty Then
                pUsuario.EnderecosUsuarios(0).Complemento = Nothing
            End If

            For Each objTUsuario In pUsuario.TelefonesUsuarios
                objTUsuario.DataAlteracao = dateUsu
                objTUsuario.DataInclusao = dateUsu
            Next

            ' The plain password is replaced by the DESCrypt Encrypt output before saving.
            ' RecuperarSenha relies on Decrypt reversing exactly this value.
            pUsuario.Senha = objDESCrypt.Encrypt(pUsuario.Senha)

            pUsuario.DataAlteracao = dateUsu
            pUsuario.DataInclusao = dateUsu

            ' A fresh confirmation record starts with no DataConfirmacao and a new random Guid.
            ' ConfirmarCadastro later finds the user by this Guid, and EnviarEmail puts it into
            ' the link.
            pUsuario.ConfirmacaoCadastro = New VOL.EvimailContext.ConfirmacaoCadastro
            pUsuario.ConfirmacaoCadastro.DataConfirmacao = Nothing
            pUsuario.ConfirmacaoCadastro.DataEnvioSolic = dateUsu
            pUsuario.ConfirmacaoCadastro.Identificador = System.Guid.NewGuid

            ' The email goes out only after a successful save, so the Guid in the link already
            ' exists in storage. EnviarEmail logs its own errors, so a failed send still leaves
            ' this method returning True.
            If Incluir(pUsuario) Then
                If SubmitChanges() Then
                    EnviarEmail(pConteudoEmail, pUsuario, pAssuntoEmail, manchete, mensagem, caminhoImagem)
                    Return True
                Else
                    Return False
                End If
            End If

            'Se saiu daqui, retorna false
            Return False
        Catch nex As NotImplementedException
            ' NotImplementedException is caught on its own but logged with the same prefix as any
            ' other exception. Both paths fall through to return False.
            objLog.Error("IncluirUsuario (BllUsuario): " & nex.Message)
        Catch ex As Exception
            objLog.Error("IncluirUsuario (BllUsuario): " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Fills the HTML template placeholders and sends it to the user's first email. Needs
    ''' pUsuario.ConfirmacaoCadastro set, which IncluirUsuario does first. Errors are logged and
    ''' swallowed, so callers cannot tell whether sending succeeded.
    ''' </summary>
    Public Sub EnviarEmail(pConteudoEmail As String, pUsuario As Usuario, pAssuntoEmail As String, manchete As String, mensagem As String, caminhoImagem As String)
        Try
            Dim objEmail As New VOL.Email

            ' Replacements run in this order over the growing text. A value inserted earlier that
            ' happens to contain a later token, such as a manchete containing @@MENSAGEM, would
            ' itself be replaced. A Nothing template throws here and is only logged.
            pConteudoEmail = pConteudoEmail.Replace("@@USUARIO", pUsuario.NomeCompleto)
            pConteudoEmail = pConteudoEmail.Replace("@@MANCHETE", manchete)
            pConteudoEmail = pConteudoEmail.Replace("@@MENSAGEM", mensagem)
            pConteudoEmail = pConteudoEmail.Replace("@@CAMINHOIMAGENS", caminhoImagem)
            ' The full link appends the Guid as a query string to the configured site address.
            ' @@SITEINCOMPLETO gives the same page without it, and @@CHAVEATIVACAO gives the bare
            ' Guid, so a template can offer both the link and a manual key.
            pConteudoEmail = pConteudoEmail.Replace("@@SITECOMPLETO", VOL.Config.EnderecoSite & "Webforms/ConfirmacaoCadastro.aspx?guid=" & pUsuario.ConfirmacaoCadastro.Identificador.ToString)
            pConteudoEmail = pConteudoEmail.Replace("@@SITEINCOMPLETO", VOL.Config.EnderecoSite & "Webforms/ConfirmacaoCadastro.aspx")
            pConteudoEmail = pConteudoEmail.Replace("@@CHAVEATIVACAO", pUsuario.ConfirmacaoCadastro.Identificador.ToString)

            objEmail.From = Config.EmailFrom
            objEmail.FromName = Config.NomeFrom
            objEmail.ReplyTo = Config.EmailFrom
            ' The recipient is element 0 of UsuarioEmails, the same entry IncluirUsuario stamped.
            objEmail.To.Add(pUsuario.UsuarioEmails(0).EnderecoEmail)
            objEmail.Body = pConteudoEmail
            objEmail.Subject = pAssuntoEmail
            objEmail.IsHtml = True
            objEmail.SMTPServer = Config.SMTPServer
            objEmail.SendMail()
        Catch ex As Exception
            objLog.Error("Erro enviando email: (BllUsuario): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves edits to an existing user graph. It stamps alteration dates, adds inclusion dates for
    ''' new children and deletes stored phones absent from the incoming list. Returns the
    ''' SubmitChanges result, or False after a logged exception.
    ''' </summary>
    Public Function AlterarUsuario(pUsuario As Usuario) As Boolean
        Try
            Dim dateUsu As DateTime = DateTime.Now
            ' Only the email flagged IndTitular gets a new alteration date. If no email has the
            ' flag, none is stamped.
            Dim objUsuarioEmail As UsuarioEmail = pUsuario.UsuarioEmails.FirstOrDefault(Function(obj) obj.IndTitular)
            Dim objTelefonesBD As List(Of TelefonesUsuario)

            If Not objUsuarioEmail Is Nothing Then
                objUsuarioEmail.DataAlteracao = dateUsu
            End If

            If Not pUsuario.UsuarioPF Is Nothing Then
                pUsuario.UsuarioPF.DataAlteracao = dateUsu
            End If

            If Not pUsuario.UsuarioPJ Is Nothing Then
                pUsuario.UsuarioPJ.DataAlteracao = dateUsu
            End If

            ' CodEndUsu 0 marks an address not yet stored, so only then does it get an inclusion
            ' date. Element 0 must exist.
            If pUsuario.EnderecosUsuarios(0).CodEndUsu = 0 Then 'Inclusão
                pUsuario.EnderecosUsuarios(0).DataInclusao = dateUsu
            End If

            pUsuario.EnderecosUsuarios(0).DataAlteracao = dateUsu

            If pUsuario.EnderecosUsuarios(0).Complemento = String.Empty Then
                pUsuario.EnderecosUsuarios(0).Complemento = Nothing
            End If

            ' Loads the phones currently stored for this user, so they can be compared with the
            ' phones submitted.
            objTelefonesBD = (New BllTelefoneUsuario()).ObterTelefonesPorUsuario(pUsuario.CodUsuario)

            ' Each submitted phone is struck off the stored list by code. For example, stored
            ' codes 5, 7 and 9 with submitted codes 5 and 0 leave 7 and 9. A new phone has code 0,
            ' so it matches nothing and removes nothing.
            For Each objTUsuario In pUsuario.TelefonesUsuarios
                If objTUsuario.CodTelefoneUsu = 0 Then
                    objTUsuario.DataInclusao = dateUsu
                End If
                objTUsuario.DataAlteracao = dateUsu
                objTelefonesBD.RemoveAll(Function(obj) obj.CodTelefoneUsu = objTUsuario.CodTelefoneUsu)
            Next

            ' Whatever is left was stored but not submitted, so the user dropped it. Each one is
            ' passed to BllTelefoneUsuario.Excluir.
            If objTelefonesBD.Count > 0 Then
                With New BllTelefoneUsuario
                    For Each objTelefone In objTelefonesBD
                        .Excluir(objTelefone)
                    Next
                End With
            End If

            pUsuario.DataAlteracao = dateUsu

            Return SubmitChanges()
        Catch ex As Exception
            objLog.Error("AlterarUsuario (BllUsuario): " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The user code arrives as text. A non-numeric value makes CInt throw, which is logged and
    ''' gives False. An unknown code also gives False without saving.
    ''' </summary>
    Public Function AlterarSenha(pCodUsuario As String, pSenha As String) As Boolean
        Try
            Dim dateUsu As DateTime = DateTime.Now
            Dim objDESCrypt As New Marlin.Criptografia.Marlin.DESCrypt
            Dim objUsuario As Usuario = BuscarPorIdentificador(CInt(pCodUsuario))

            If Not objUsuario Is Nothing Then
                ' Stored through the same Encrypt call as at registration, so login and recovery
                ' see the same format.
                objUsuario.Senha = objDESCrypt.Encrypt(pSenha)
                objUsuario.DataAlteracao = dateUsu

                Return SubmitChanges()
            End If
        Catch ex As Exception
            objLog.Error("AlterarSenha (BllUsuario): " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Marks the registration confirmed for the user whose Guid matches. Unknown Guids return
    ''' False. A second confirmation simply overwrites DataConfirmacao with the new time.
    ''' </summary>
    Public Function ConfirmarCadastro(strGuid As String) As Boolean
        Try
            Dim dateUsu As DateTime = DateTime.Now
            Dim objUsuario As Usuario = ObterUsuarioPorGuid(strGuid)

            If Not objUsuario Is Nothing Then
                ' Assumes the found user has a ConfirmacaoCadastro. If it is Nothing, the
                ' exception is logged and False is returned.
                objUsuario.ConfirmacaoCadastro.DataConfirmacao = dateUsu
                Return SubmitChanges()
            End If
        Catch ex As Exception
            objLog.Error("ConfirmarCadastro (BllUsuario): " & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Recuperar o usuário levando em consideração o guid
    ''' </summary>
    ''' <param name="pStrGuid">Guid utilizado para recuperar o usuário</param>
    ''' <returns>Objeto usuário</returns>
    Public Function ObterUsuarioPorGuid(pStrGuid As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorGuid(pStrGuid)
    End Function

    Public Function ObterUsuarioPorEmailTitular(pEmailTitular As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorEmailTitular(pEmailTitular)
    End Function

    Public Function ObterUsuarioPorEmail(pEmail As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorEmail(pEmail)
    End Function

    Public Function ObterUsuarioPorCPF(pCPF As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorCPF(pCPF)
    End Function

    Public Function ObterUsuarioPorCNPJ(pCNPJ As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorCNPJ(pCNPJ)
    End Function

    Public Function ObterUsuarioPorLogin(pLogin As String) As Usuario
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioPorLogin(pLogin)
    End Function

    ''' <summary>
    ''' True means another user already holds this titular email. The user passed in pCodUsuario is
    ''' ignored, so an edit form can pass its own code and not clash with itself. For example, an
    ''' email owned by user 12 gives False for pCodUsuario 12 and True for the default 0.
    ''' </summary>
    Public Function VerificarExistenciaEmailTitular(pEmailTitular As String, Optional pCodUsuario As Integer = 0) As Boolean
        Dim objDalUsuario As New DalUsuario
        Dim objUsuario As Usuario = objDalUsuario.ObterUsuarioPorEmailTitular(pEmailTitular)

        If objUsuario Is Nothing Then
            Return False
        Else
            Return objUsuario.CodUsuario <> pCodUsuario
        End If
    End Function

    ''' <summary>
    ''' Same ownership rule as above, but the lookup is ObterUsuarioPorEmail rather than the titular
    ''' lookup, despite the parameter name.
    ''' </summary>
    Public Function VerificarExistenciaEmail(pEmailTitular As String, Optional pCodUsuario As Integer = 0) As Boolean
        Dim objDalUsuario As New DalUsuario
        Dim objUsuario As Usuario = objDalUsuario.ObterUsuarioPorEmail(pEmailTitular)

        If objUsuario Is Nothing Then
            Return False
        Else
            Return objUsuario.CodUsuario <> pCodUsuario
        End If
    End Function

    ''' <summary>
    ''' Same rule applied to the CPF lookup. With the default 0, any existing owner counts as a
    ''' clash.
    ''' </summary>
    Public Function VerificarExistenciaCPF(pCPF As String, Optional pCodUsuario As Integer = 0) As Boolean
        Dim objDalUsuario As New DalUsuario
        Dim objUsuario As Usuario = objDalUsuario.ObterUsuarioPorCPF(pCPF)

        If objUsuario Is Nothing Then
            Return False
        Else
            Return objUsuario.CodUsuario <> pCodUsuario
        End If
    End Function

    ''' <summary>
    ''' Same rule applied to the CNPJ lookup.
    ''' </summary>
    Public Function VerificarExistenciaCNPJ(pCNPJ As String, Optional pCodUsuario As Integer = 0) As Boolean
        Dim objDalUsuario As New DalUsuario
        Dim objUsuario As Usuario = objDalUsuario.ObterUsuarioPorCNPJ(pCNPJ)

        If objUsuario Is Nothing Then
            Return False
        Else
            Return objUsuario.CodUsuario <> pCodUsuario
        End If
    End Function

    ''' <summary>
    ''' Same rule applied to the login lookup.
    ''' </summary>
    Public Function VerificarExistenciaLogin(pLogin As String, Optional pCodUsuario As Integer = 0) As Boolean
        Dim objDalUsuario As New DalUsuario
        Dim objUsuario As Usuario = objDalUsuario.ObterUsuarioPorLogin(pLogin)

        If objUsuario Is Nothing Then
            Return False
        Else
            Return objUsuario.CodUsuario <> pCodUsuario
        End If
    End Function

    ''' <summary>
    ''' Emails the user their login and decrypted password, using the given template. Reports the
    ''' outcome through EnumRetorno as well as the Boolean. If an exception occurs before
    ''' EnumRetorno is set, it keeps whatever value it held before, and only the log records the
    ''' error.
    ''' </summary>
    Public Function RecuperarSenha(pEmailTitular As String, pAssuntoEmail As String, pConteudoEmail As String) As Boolean
        Try
            Dim objUsuario As Usuario = ObterUsuarioPorEmailTitular(pEmailTitular)

            If objUsuario Is Nothing Then
                ' No user for this titular email gives UsuarioNaoExistente and returns False
                ' without sending anything.
                EnumRetorno = VOL.Enumeracao.EnumRetornoRecuperarSenha.UsuarioNaoExistente

            Else
                Dim objEmail As New VOL.Email
                Dim objDESCrypt As New Marlin.Criptografia.Marlin.DESCrypt

                pConteudoEmail = pConteudoEmail.Replace("@@USUARIO", objUsuario.NomeCompleto)
                pConteudoEmail = pConteudoEmail.Replace("@@LOGINUSUARIO", objUsuario.Login)
                ' Decrypt reverses the Encrypt applied in IncluirUsuario and AlterarSenha to fill
                ' the @@SENHA token.
                pConteudoEmail = pConteudoEmail.Replace("@@SENHA", objDESCrypt.Decrypt(objUsuario.Senha))

                objEmail.From = Config.EmailFrom
                objEmail.FromName = Config.NomeFrom
                objEmail.ReplyTo = Config.EmailFrom
                ' The message goes to the address as the caller typed it. This is the value just
                ' matched by ObterUsuarioPorEmailTitular.
                objEmail.To.Add(pEmailTitular)
                objEmail.Body = pConteudoEmail
                objEmail.Subject = pAssuntoEmail
                objEmail.IsHtml = True
                objEmail.SMTPServer = Config.SMTPServer
                ' Unlike EnviarEmail, this checks the Boolean from SendMail. Only a True result
                ' yields Ok and True. False gives ErroEmail and then False.
                If objEmail.SendMail() Then
                    EnumRetorno = VOL.Enumeracao.EnumRetornoRecuperarSenha.Ok
                    Return True
                Else
                    EnumRetorno = VOL.Enumeracao.EnumRetornoRecuperarSenha.ErroEmail
                End If
            End If
        Catch ex As Exception
            objLog.Error("RecuperarSenha (BllUsuario): " & ex.Message)
        End Try

        Return False
    End Function

    Public Function EfetuarLogin(pLogin As String, pSenha As String) As Usuario
        Return New DAL.DalUsuario().EfetuarLogin(pLogin, pSenha)
    End Function

    Public Function SaldoPorUsuario(pCodUsuario As Integer) As VOL.EvimailContext.procSaldoPorUsuarioResult
        Return New DAL.DalUsuario().SaldoPorUsuario(pCodUsuario)
    End Function

    ''' <summary>
    ''' Turns the optional enum filters into the nullable flags the DAL search takes. pRegistros is
    ''' ByRef and is passed straight through, so the caller receives the count the DAL reports for
    ''' paging.
    ''' </summary>
    Public Function BuscarEmail(pCodUsuario As Integer, pDirecao As VOL.Enumeracao.EnumDirecaoEmail?, pRemetente As String, pDestinatario As String, pAssunto As String, _
                                pAnexos As VOL.Enumeracao.EnumStatusAnexoEmail?, pStatusEmail As VOL.Enumeracao.EnumStatusEmail?, pDataInicial As DateTime?, pDataFinal As DateTime?, pPaginaAtual As Integer, pTamanhoPagina As Integer, _
                                Optional ByRef pRegistros As Integer = 0) As List(Of VOL.EvimailContext.procBuscarEmailResult)
        Dim objDAL As New DAL.DalUsuario
        ' Each flag is True or Nothing, never False, so Nothing means no filter. A null enum
        ' compares as its zero value through GetValueOrDefault.
        Dim blnEnviado As Boolean? = IIf(pDirecao.GetValueOrDefault = VOL.Enumeracao.EnumDirecaoEmail.EnviadoEEncaminhado, True, Nothing)
        Dim blnRecebido As Boolean? = IIf(pDirecao.GetValueOrDefault = VOL.Enumeracao.EnumDirecaoEmail.Encaminhado, True, Nothing)
        ' Empty search strings become Nothing, so a blank box applies no text filter.
        Dim strRemetente As String = IIf(String.IsNullOrEmpty(pRemetente), Nothing, pRemetente)
        Dim strDestinatario As String = IIf(String.IsNullOrEmpty(pDestinatario), Nothing, pDestinatario)
        Dim strAssunto As String = IIf(String.IsNullOrEmpty(pAssunto), Nothing, pAssunto)
        Dim blnComAnexo As Boolean? = IIf(pAnexos.GetValueOrDefault = VOL.Enumeracao.EnumStatusAnexoEmail.ComAnexo, True, Nothing)
        Dim blnSemAnexo As Boolean? = IIf(pAnexos.GetValueOrDefault = VOL.Enumeracao.EnumStatusAnexoEmail.SemAnexo, True, Nothing)
        Dim blnStatusEnviado As Boolean? = IIf(pStatusEmail.GetValueOrDefault = VOL.Enumeracao.EnumStatusEmail.Enviado, True, Nothing)
        ' ErroEnderecamento sets both blnErro and blnRecebendo, so that status is searched under
        ' both conditions.
        Dim blnErro As Boolean? = IIf(pStatusEmail.GetValueOrDefault = VOL.Enumeracao.EnumStatusEmail.Erro OrElse pStatusEmail.GetValueOrDefault = VOL.Enumeracao.EnumStatusEmail.ErroEnderecamento, True, Nothing)
        Dim blnRecebendo As Boolean? = IIf(pStatusEmail.GetValueOrDefault = VOL.Enumeracao.EnumStatusEmail.Recebendo OrElse pStatusEmail.GetValueOrDefault = VOL.Enumeracao.EnumStatusEmail.ErroEnderecamento, True, Nothing)

        Return objDAL.BuscarEmail(pCodUsuario, blnEnviado, blnRecebido, strRemetente, strDestinatario, strAssunto, blnComAnexo, blnSemAnexo, blnStatusEnviado, blnErro, blnRecebendo, pDataInicial, pDataFinal, pPaginaAtual, pTamanhoPagina, pRegistros).ToList
    End Function
    ''' <summary>
    ''' Integer-coded version of BuscarEmail. Here the direction flags can be False, and an
    ''' exception returns Nothing instead of a list, so callers must test for Nothing.
    ''' </summary>
    Public Function BuscarEmailDestinatarioIndividual(pCodUsuario As Integer, pDirecao As Integer, pRemetente As String, pDestinatario As String, pAssunto As String, _
                                pAnexos As Integer, pStatusEmail As Integer, pDataInicial As DateTime?, pDataFinal As DateTime?, pPaginaAtual As Integer, pTamanhoPagina As Integer, _
                              Optional ByRef pRegistros As Integer = 0) As List(Of VOL.EvimailContext.procBuscarEmailDestinatarioIndividualResult)
        Try
            Dim indEnviadoAux As Boolean? = Nothing
            Dim indRecebidoAux As Boolean? = Nothing
            Dim indComAnexoAux As Boolean? = Nothing
            Dim indSemAnexoAux As Boolean? = Nothing
            Dim indEnviandoAux As Boolean? = Nothing
            Dim indStatusEnviadoAux As Boolean? = Nothing
            Dim indErroAux As Boolean? = Nothing
            Dim indRecebendoAux As Boolean? = Nothing

            ' Direction 0 asks for both sent and received. Each named direction sets one flag True
            ' and the other False. Any other value leaves both Nothing.
            Select Case pDirecao
                Case 0
                    indEnviadoAux = True
                    indRecebidoAux = True

                Case VOL.Enumeracao.EnumDirecaoEmail.EnviadoEEncaminhado
                    indEnviadoAux = True
                    indRecebidoAux = False

                Case VOL.Enumeracao.EnumDirecaoEmail.Encaminhado
                    indEnviadoAux = False
                    indRecebidoAux = True

            End Select

            Select Case pAnexos
                Case VOL.Enumeracao.EnumStatusAnexoEmail.ComAnexo
                    indComAnexoAux = True

                Case VOL.Enumeracao.EnumStatusAnexoEmail.SemAnexo
                    indSemAnexoAux = True

            End Select

            Select Case pStatusEmail
                Case VOL.Enumeracao.EnumStatusEmail.Enviando
                    indEnviandoAux = True

                Case VOL.Enumeracao.EnumStatusEmail.Enviado
                    indStatusEnviadoAux = True

                ' Erro and ErroEnderecamento map to the same flag here. Unlike BuscarEmail,
                ' ErroEnderecamento does not also set the receiving flag.
                Case VOL.Enumeracao.EnumStatusEmail.Erro, VOL.Enumeracao.EnumStatusEmail.ErroEnderecamento
                    indErroAux = True

                Case VOL.Enumeracao.EnumStatusEmail.Recebendo
                    indRecebendoAux = True

            End Select

            Dim objDAL As New DAL.DalUsuario
            ' Blank strings become "" here rather than Nothing as in BuscarEmail. The flags are
            ' passed with SemAnexo before ComAnexo and StatusEnviado before Enviando, unlike the
            ' declaration order. Keep that order lined up with the DAL parameters when editing.
            Return objDAL.BuscarEmailDestinatarioIndividual(pCodUsuario, indEnviadoAux, indRecebidoAux, If(Not String.IsNullOrEmpty(pRemetente), pRemetente, ""), If(Not String.IsNullOrEmpty(pDestinatario), pDestinatario, ""), If(Not String.IsNullOrEmpty(pAssunto), pAssunto, ""), indSemAnexoAux, indComAnexoAux, indStatusEnviadoAux, indEnviandoAux, indErroAux, indRecebendoAux, pDataInicial, pDataFinal, pPaginaAtual, pTamanhoPagina, pRegistros).ToList()
        Catch ex As Exception
            objLog.Error("BuscarEmailDestinatarioIndividual (BllUsuario): " & ex.Message)
        End Try

        Return Nothing
    End Function
    Public Function ObterPedidosPosterioresPagos(pCodPedido As Integer, pCodUsuario As Integer) As List(Of VOL.EvimailContext.Pedido)
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterPedidosPosterioresPagos(pCodPedido, pCodUsuario)
    End Function

    ''' <summary>
    ''' Keeps, in their original order, the orders that have at least one item whose service type
    ''' code equals the enum's integer value. For example, asking for Periodo keeps an order holding
    ''' one Periodo item among credit items.
    ''' </summary>
    Public Function ObterPedidosPosterioresPagosPorTipo(pListaPedidos As List(Of VOL.EvimailContext.Pedido), pTipoServico As VOL.Enumeracao.EnumTipoServico) As List(Of VOL.EvimailContext.Pedido)
        Try
            Dim objListaPedidoRetorno As New List(Of VOL.EvimailContext.Pedido)

            For Each objPedido In pListaPedidos
                ' An item with no Servico throws. The catch then discards every match found so far
                ' and returns an empty list.
                If objPedido.PedidoItens.FirstOrDefault(Function(obj) obj.Servico.CodTipoServico = CInt(pTipoServico)) IsNot Nothing Then
                    objListaPedidoRetorno.Add(objPedido)
                End If
            Next

            Return objListaPedidoRetorno

        Catch ex As Exception
            objLog.Error("ObterPedidosPosterioresPagosPorTipo (BllUsuario): " & ex.Message)
        End Try

        Return New List(Of VOL.EvimailContext.Pedido)
    End Function

    ''' <summary>
    ''' Chains the DAL lookup of later paid orders with the type filter above, fixed to Periodo.
    ''' </summary>
    Public Function ObterPedidosPosterioresPagosTipoPeriodo(pCodPedido As Integer, pCodUsuario As Integer) As List(Of VOL.EvimailContext.Pedido)
        Try
            Return ObterPedidosPosterioresPagosPorTipo(ObterPedidosPosterioresPagos(pCodPedido, pCodUsuario), VOL.Enumeracao.EnumTipoServico.Periodo)
        Catch ex As Exception
            objLog.Error("ObterPedidosPosterioresPagosTipoPeriodo (BllUsuario): " & ex.Message)
        End Try

        Return New List(Of VOL.EvimailContext.Pedido)
    End Function

    ''' <summary>
    ''' Same chain as above, fixed to CreditoEmail.
    ''' </summary>
    Public Function ObterPedidosPosterioresPagosTipoCredito(pCodPedido As Integer, pCodUsuario As Integer) As List(Of VOL.EvimailContext.Pedido)
        Try
            Return ObterPedidosPosterioresPagosPorTipo(ObterPedidosPosterioresPagos(pCodPedido, pCodUsuario), VOL.Enumeracao.EnumTipoServico.CreditoEmail)
        Catch ex As Exception
            objLog.Error("ObterPedidosPosterioresPagosTipoCredito (BllUsuario): " & ex.Message)
        End Try

        Return New List(Of VOL.EvimailContext.Pedido)
    End Function

    Public Function ObterPedidoAtual(pCodUsuario As Integer) As Pedido
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterPedidoAtual(pCodUsuario)
    End Function

    ''' <summary>
    ''' Without a current order there is no order code to query, so an empty list is returned
    ''' instead of calling the DAL.
    ''' </summary>
    Public Function ObterEmailsEnviadosPedidoAtual(pCodUsuario As Integer) As List(Of VOL.EvimailContext.Email)
        Dim objDalUsuario As New DalUsuario
        Dim objPedidoAtual As VOL.EvimailContext.Pedido = ObterPedidoAtual(pCodUsuario)

        If Not objPedidoAtual Is Nothing Then
            Return objDalUsuario.ObterEmailsEnviadosPedidoAtual(objPedidoAtual.CodPedido)
        End If

        'Se saiu daqui, é porque não existe pedido para o usuário corrente
        Return New List(Of VOL.EvimailContext.Email)
    End Function

    Public Function ObterTodosEmailsEnviados(pCodUsuario As Integer) As List(Of VOL.EvimailContext.Email)
        Dim objDalUsuario As New DalUsuario
        Dim objDalPedido As New DalPedido

        ' The latest order only gates the query. The emails are then fetched by user, not by that
        ' order's code.
        Dim objPedidoAtual As VOL.EvimailContext.Pedido = objDalPedido.ObterUltimoPedido(pCodUsuario)

        If Not objPedidoAtual Is Nothing Then
            Return objDalUsuario.ObterTodosEmailsEnviados(pCodUsuario)
        End If

        'Se saiu daqui, é porque não existe pedido para o usuário corrente
        Return New List(Of VOL.EvimailContext.Email)
    End Function

    ''' <summary>
    ''' Counts by loading the full list of the current order's emails. With no current order the
    ''' count is 0.
    ''' </summary>
    Public Function ObterQuantidadeEmailsEnviadosPedidoAtual(pCodUsuario As Integer) As Integer
        Return ObterEmailsEnviadosPedidoAtual(pCodUsuario).Count
    End Function

    Public Function ObterEnderecosDeEmailPorUsuario(pCodUsuario As Integer) As List(Of UsuarioEmail)
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterEnderecosDeEmailPorUsuario(pCodUsuario).ToList
    End Function

    ''' <summary>
    ''' Overload that also takes pIndAtivo. Both overloads turn the DAL result into a List.
    ''' </summary>
    Public Function ObterEnderecosDeEmailPorUsuario(pCodUsuario As Integer, pIndAtivo As Boolean) As List(Of UsuarioEmail)
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterEnderecosDeEmailPorUsuario(pCodUsuario, pIndAtivo).ToList
    End Function

    Public Function ObterUsuarioEmailPorCodUsuarioEmail(pCodUsuarioEmail As Integer) As VOL.EvimailContext.UsuarioEmail
        Dim objDalUsuario As New DalUsuario
        Return objDalUsuario.ObterUsuarioEmailPorCodUsuarioEmail(pCodUsuarioEmail)
    End Function

    ''' <summary>
    ''' Removal is soft: the email row stays and indAtivo becomes False, so the pIndAtivo overload
    ''' can still tell active from inactive. An unknown code yields Nothing, the property set
    ''' throws, and the method returns False after logging.
    ''' </summary>
    Public Function RemoverEmailAdicional(pCodUsuarioEmail As Integer) As Boolean
        Try
            Dim objUsuarioEmail As VOL.EvimailContext.UsuarioEmail

            objUsuarioEmail = ObterUsuarioEmailPorCodUsuarioEmail(pCodUsuarioEmail)
            objUsuarioEmail.indAtivo = False

            Return SubmitChanges()

        Catch ex As Exception
            objLog.Error("BllUsuario - RemoverEmailAdicional: " & ex.Message)
        End Try

        Return False
    End Function
#End Region

End Class
