Namespace EvimailContext

    ''' <summary>
    ''' Mensagem do usuário: as enviadas têm IndEnviado, as outras chegaram (encaminhadas) a ele.
    ''' </summary>
    Public Class Email
        ''' <summary>
        ''' Key used by attachments, recipients and content, each through a CodEmail column.
        ''' </summary>
        <Key> Public Property CodEmail As Integer
        Public Property CodUsuario As Integer
        ''' <summary>
        ''' Nullable: e-mails tied to no order never match ObterEmailsEnviadosPedidoAtual.
        ''' </summary>
        Public Property CodPedido As Integer?
        Public Property EmailRemetente As String
        Public Property NomeRemetente As String
        Public Property Assunto As String
        ''' <summary>
        ''' Sorts the searches and bounds their date filters inclusively.
        ''' </summary>
        Public Property DataEnvio As Date
        ''' <summary>
        ''' Holds EnumStatusEmail values 1 to 5.
        ''' </summary>
        Public Property CodStatusEmail As Integer
        ''' <summary>
        ''' Decides direction in FiltrarEmails and which e-mails are counted as sent in the balance.
        ''' </summary>
        Public Property IndEnviado As Boolean
        ''' <summary>
        ''' One-to-one, configured in EvimailDataContext with EmailConteudo.CodEmail as the foreign
        ''' key.
        ''' </summary>
        Public Overridable Property EmailConteudo As EmailConteudo
        ''' <summary>
        ''' Starts as an empty list, so a new Email never has Nothing here. FiltrarEmails tests Any
        ''' on it for the attachment filters.
        ''' </summary>
        <ForeignKey("CodEmail")> Public Overridable Property EmailAnexos As New List(Of EmailAnexo)
        <ForeignKey("CodEmail")> Public Overridable Property EmailDestinatarios As New List(Of EmailDestinatario)
    End Class

    Public Class EmailConteudo
        ''' <summary>
        ''' Shares its key with the Email, so each e-mail has at most one content row.
        ''' </summary>
        <Key> Public Property CodEmail As Integer
        Public Property ConteudoHtml As String
        Public Property ConteudoTexto As String
    End Class

    Public Class EmailAnexo
        <Key> Public Property CodEmailAnexo As Integer
        Public Property CodEmail As Integer
    End Class

    Public Class EmailDestinatario
        ''' <summary>
        ''' One row per recipient address, so the individual search returns one line each.
        ''' </summary>
        <Key> Public Property CodEmailDestinatario As Integer
        Public Property CodEmail As Integer
        ''' <summary>
        ''' Searched by substring in both e-mail searches.
        ''' </summary>
        Public Property EnderecoEmail As String
        Public Property IndRecebimento As Boolean
        Public Property DataRecebimento As Date?
        Public Property IndLeituraConteudo As Boolean?
        Public Property DataLeituraConteudo As Date?
        Public Property IndLeituraAnexos As Boolean
        Public Property DataLeituraAnexos As Date?
        Public Property DataAlteracao As Date?
        Public Overridable Property Email As Email
    End Class

    Public Class EnvioSolicitacao
        <Key> Public Property CodEnvioSolicitacao As Integer
        ''' <summary>
        ''' Found by DalEnvioSolicitacao after parsing the text form.
        ''' </summary>
        Public Property Identificador As Guid
    End Class

    Public Class ArquivoExtensao
        <Key> Public Property CodArquivoExtensao As Integer
        Public Property Extensao As String
    End Class

    ''' <summary>
    ''' Linhas das buscas de e-mails (antes procedures do banco).
    ''' </summary>
    Public Class procBuscarEmailResult
        ''' <summary>
        ''' Types whose names start with proc are left out of the model by EvimailDataContext, so
        ''' these are only result shapes, not tables.
        ''' </summary>
        Public Property CodEmail As Integer
        Public Property Assunto As String
        Public Property EmailRemetente As String
        Public Property DataEnvio As Date
        Public Property CodStatusEmail As Integer
    End Class

    Public Class procBuscarEmailDestinatarioIndividualResult
        Inherits procBuscarEmailResult
        ''' <summary>
        ''' Inherits the five e-mail columns and adds the recipient.
        ''' </summary>
        Public Property CodEmailDestinatario As Integer
        Public Property EnderecoEmail As String
    End Class

    Public Class procSaldoPorUsuarioResult
        Public Property QtdCreditos As Integer
        Public Property QtdEnviados As Integer
        ''' <summary>
        ''' QtdCreditos minus QtdEnviados; may be negative.
        ''' </summary>
        Public Property Saldo As Integer
    End Class

End Namespace
