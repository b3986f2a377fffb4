' Business wrapper for email attachments; a lookup by code creates a DalEmailAnexo and returns its
' result.
Imports DAL
Imports VOL
Public Class BllEmailAnexo : Inherits BllGenerics(Of EvimailContext.EmailAnexo)
    Public Function BuscaPeloIdentificador(codEmailAnexo As Integer) As EvimailContext.EmailAnexo
        Dim dal As New DalEmailAnexo()
        Return dal.BuscaPeloIdentificador(codEmailAnexo)
    End Function

End Class
