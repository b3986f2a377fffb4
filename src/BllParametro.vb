' Parameter operations are passed directly to DalParametro. The class does not derive from
' BllGenerics, so errors are not logged here and reach the callers.
Imports DAL
Imports VOL.EvimailContext
Public Class BllParametro


    Public Function ObterDetalhesParametro(pCodParametro As Integer) As Parametro
        Dim dalParametro As New DalParametro()
        Return dalParametro.ObterDetalhesParametro(pCodParametro)
    End Function

    Public Function InserirParametro(oParametro As Parametro) As String
        Dim dalParametro As New DalParametro()
        dalParametro.Incluir(oParametro)
        ' The empty string is returned whenever the data call does not throw.
        Return ""
    End Function

    Public Function AlterarParametro(oParametro As Parametro) As String
        Dim dalParametro As New DalParametro()
        dalParametro.Atualizar(oParametro)
        Return ""
    End Function

End Class
