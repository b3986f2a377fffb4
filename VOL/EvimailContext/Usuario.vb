Namespace EvimailContext

    ''' <summary>
    ''' Usuário do site, com seus e-mails, endereços, telefones e a confirmação do cadastro.
    ''' </summary>
    Public Class Usuario
        <Key> Public Property CodUsuario As Integer
        Public Property Login As String
        ''' <summary>
        ''' Holds the encrypted form that EfetuarLogin compares against.
        ''' </summary>
        Public Property Senha As String
        Public Property NomeCompleto As String
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
        ''' <summary>
        ''' A user may have several addresses. IndTitular marks the one ObterUsuarioPorEmailTitular
        ''' finds, and IndAtivo is toggled by DalUsuarioEmails.
        ''' </summary>
        <ForeignKey("CodUsuario")> Public Overridable Property UsuarioEmails As New List(Of UsuarioEmail)
        ''' <summary>
        ''' One-to-one, configured in EvimailDataContext, keyed by CodUsuario. The same holds for
        ''' UsuarioPJ and ConfirmacaoCadastro below. Users without the row have Nothing here.
        ''' </summary>
        Public Overridable Property UsuarioPF As UsuarioPF
        Public Overridable Property UsuarioPJ As UsuarioPJ
        <ForeignKey("CodUsuario")> Public Overridable Property EnderecosUsuarios As New List(Of EnderecosUsuario)
        <ForeignKey("CodUsuario")> Public Overridable Property TelefonesUsuarios As New List(Of TelefonesUsuario)
        ''' <summary>
        ''' Its Identificador is what ObterUsuarioPorGuid searches for.
        ''' </summary>
        Public Overridable Property ConfirmacaoCadastro As ConfirmacaoCadastro
    End Class

    Public Class UsuarioEmail
        <Key> Public Property CodUsuarioEmail As Integer
        Public Property CodUsuario As Integer
        Public Property EnderecoEmail As String
        ''' <summary>
        ''' Set only on the address treated as the user's main one in lookups by titular e-mail.
        ''' </summary>
        Public Property IndTitular As Boolean
        Public Property IndAtivo As Boolean
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
        Public Overridable Property Usuario As Usuario
    End Class

    Public Class UsuarioPF
        ''' <summary>
        ''' The key is the user's own code, so each user has at most one UsuarioPF row, and the same
        ''' holds for UsuarioPJ.
        ''' </summary>
        <Key> Public Property CodUsuario As Integer
        ''' <summary>
        ''' Compared for exact equality in ObterUsuarioPorCPF, so stored and searched text must use
        ''' the same format; CNPJ below works the same way.
        ''' </summary>
        Public Property CPF As String
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
    End Class

    Public Class UsuarioPJ
        <Key> Public Property CodUsuario As Integer
        Public Property CNPJ As String
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
    End Class

    Public Class EnderecosUsuario
        <Key> Public Property CodEndUsu As Integer
        Public Property CodUsuario As Integer
        Public Property CodTipoEnd As Integer
        Public Property Complemento As String
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
    End Class

    Public Class TelefonesUsuario
        ''' <summary>
        ''' Listed per user by DalTelefoneUsuario.
        ''' </summary>
        <Key> Public Property CodTelefoneUsu As Integer
        Public Property CodUsuario As Integer
        Public Property DataInclusao As Date
        Public Property DataAlteracao As Date
    End Class

    Public Class ConfirmacaoCadastro
        ''' <summary>
        ''' The key is the user's code, so a user has at most one confirmation row.
        ''' </summary>
        <Key> Public Property CodUsuario As Integer
        Public Property Identificador As Guid
        Public Property DataEnvioSolic As Date
        ''' <summary>
        ''' Nullable, so the row can exist with no confirmation date.
        ''' </summary>
        Public Property DataConfirmacao As Date?
    End Class

End Namespace
