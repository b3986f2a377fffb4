''' <summary>
''' Loads one Parametro by key through the thread's shared context, giving Nothing when absent.
''' </summary>
Public Class DalParametro
    Inherits Generics

    Public Function ObterDetalhesParametro(pCodParametro As Integer) As Parametro
        Return Contexto.Set(Of Parametro)().Find(pCodParametro)
    End Function

End Class
