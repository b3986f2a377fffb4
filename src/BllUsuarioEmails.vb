' Forwards queries and updates on the e-mails registered to users to a DalUsuarioEmails created
' fresh for each call. These methods hold no state of their own, so they can be called in any
' order, and each return value comes straight from the data layer.
Imports DAL
Imports VOL.EvimailContext

Public Class BllUsuarioEmails
    Inherits BllGenerics(Of UsuarioEmail)

    Public Function BuscarEmailsRegistradosPorUsuario(ByVal codUsuario As Integer) As List(Of UsuarioEmail)
        Dim dal = New DalUsuarioEmails()
        Return dal.BuscarEmailsRegistradosPorUsuario(codUsuario)
    End Function

    ''' <summary>
    ''' Having no access modifier, this function takes the default Public access of a class member.
    ''' </summary>
    Function BuscarTodosEmailsRegistrados() As List(Of UsuarioEmail)
        Dim dal = New DalUsuarioEmails()
        Return dal.BuscarTodos()
    End Function

    Public Function BuscarUsuarioPorEmail(ByVal email As String) As UsuarioEmail
        Dim dal = New DalUsuarioEmails()
        Return dal.BuscarUsuarioPorEmail(email)
    End Function

    Public Sub AlterarIndAtivo(ByVal pCodUsuarioEmail As Long)
        Dim dal = New DalUsuarioEmails()
        dal.AlterarIndAtivo(pCodUsuarioEmail)
    End Sub

    Public Sub InserirEmail(ByVal objUsuarioEmail As UsuarioEmail)
        Dim dal = New DalUsuarioEmails()
        dal.InserirEmail(objUsuarioEmail)
    End Sub

End Class
