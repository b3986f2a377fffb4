' Business rules for maintenance users sit on top of DalUsuarioManutencao, which is created anew
' in each method. Insert and update first ask VerificarEmail about the user's e-mail and write
' only when it returns True. They return an empty string on success, or a Portuguese message when
' the e-mail is taken. The remaining methods forward lookups, login checks, password changes and
' permission (Permissao) records to the data layer unchanged.
Imports DAL
Imports VOL.EvimailContext
Public Class BllUsuarioManutencao
    
    Public Function InserirUsuario(ByVal objUsuario As UsuarioManutencao) As String
        Dim dal As New DalUsuarioManutencao
        ' The user code passed here is 0, whereas AlterarUsuario passes the user's own
        ' CodUsuarioManutencao, so the data layer sees which case it is checking.
        If dal.VerificarEmail(objUsuario.EmailUsuario, 0) = True Then
            dal.Incluir(objUsuario)
            ' Success is an empty string rather than a Boolean, so callers must compare the result
            ' with "" to know whether the insert happened.
            Return ""
        Else
            Return "O e-mail informado já está sendo utilizado por outro usuário!"
        End If
    End Function

    Public Function ValidarRegrasUsuario(ByVal EmailUsuario As String, Optional ByVal CodUsuario As Integer = 0) As Boolean
        Dim dal As New DalUsuarioManutencao
        Return dal.VerificarEmail(EmailUsuario, CodUsuario)

    End Function

    Public Function AlterarUsuario(ByVal objUsuario As UsuarioManutencao) As String
        Dim dal As New DalUsuarioManutencao
        ' A True result allows the update; on False nothing is written and the message is returned
        ' instead.
        If dal.VerificarEmail(objUsuario.EmailUsuario, objUsuario.CodUsuarioManutencao) = True Then
            dal.Atualizar(objUsuario)
            Return ""
        Else
            Return "O e-mail informado já está sendo utilizado por outro usuário!"
        End If
    End Function

    Public Function ObterDetalhesUsuario(ByVal CodUsuario As Integer) As VOL.EvimailContext.UsuarioManutencao
        Dim dal As New DalUsuarioManutencao
        Return dal.ObterDetalhesUsuario(CodUsuario)

    End Function

    ''' <summary>
    ''' The overload is picked by argument type: an Integer goes to the code lookup, and a String
    ''' goes to this Identificacao lookup.
    ''' </summary>
    Public Function ObterDetalhesUsuario(ByVal Identificacao As String) As VOL.EvimailContext.UsuarioManutencao
        Dim dal As New DalUsuarioManutencao
        Return dal.ObterDetalhesUsuario(Identificacao)

    End Function

    Public Function VerificarLogin(ByVal Identificacao As String, Optional ByVal CodUsuario As Integer = 0) As Boolean
        Dim dal As New DalUsuarioManutencao
        Return dal.VerificarLogin(Identificacao, CodUsuario)

    End Function

    Public Sub IncluirRecurso(ByVal objUsuarioRecurso As Permissao)
        Dim dal As New DalUsuarioManutencao
        dal.Incluir(objUsuarioRecurso)

    End Sub

    Public Sub ExcluirRecurso(ByVal objUsuarioRecurso As Permissao)
        Dim dal As New DalUsuarioManutencao
        ' The predicate matches rows on both keys: for user 5 and maintenance 3, only a row with
        ' CodUsuarioManutencao = 5 and CodManutencao = 3 matches.
        dal.Excluir(Of Permissao)(objUsuarioRecurso, (Function(obj) obj.CodUsuarioManutencao = objUsuarioRecurso.CodUsuarioManutencao And obj.CodManutencao = objUsuarioRecurso.CodManutencao))

    End Sub

    Public Sub ExcluirPermissoes(ByVal CodUsuario As Integer)
        Dim dal As New DalUsuarioManutencao
        dal.ExcluirPermissoes(CodUsuario)

    End Sub

    ''' <summary>
    ''' Gives the same answer as ValidarRegrasUsuario, since both forward the same arguments to the
    ''' data layer's VerificarEmail.
    ''' </summary>
    Public Function VerificarEmail(ByVal Email As String, Optional ByVal CodUsuario As Integer = 0) As Boolean
        Dim dal As New DalUsuarioManutencao
        Return dal.VerificarEmail(Email, CodUsuario)

    End Function

    Public Function AlterarSenha(ByVal EmailUsuario As String, ByVal NovaSenha As String) As Boolean
        Dim dal As New DalUsuarioManutencao

        ' The data layer's Boolean is returned unchanged; no rule is applied here to the new
        ' password.
        Return dal.AlterarSenha(EmailUsuario, NovaSenha)
    End Function

    Public Function ObterDadosPorEmail(ByVal email As String) As VOL.EvimailContext.UsuarioManutencao
        Dim dal As New DalUsuarioManutencao
        Return dal.ObterDadosPorEmail(email)
    End Function

End Class
