' Business wrapper for states, delegating lookups by code, name or abbreviation to a new DalEstado
' on each call.
Imports DAL
Imports VOL.EvimailContext
Public Class BllEstado : Inherits BllGenerics(Of Estado)

    Public Function BuscarPorIdentificador(pCodEstado As Integer) As Estado
        Dim dalEstado As New DalEstado()
        Return dalEstado.BuscarPorIdentificador(pCodEstado)
    End Function

    Public Function BuscarPorNome(pNomeEstado As String) As Estado
        Dim dalEstado As New DalEstado()
        Return dalEstado.BuscarPorNome(pNomeEstado)
    End Function

    Public Function BuscarPorSigla(pSiglaEstado As String) As Estado
        Dim dalEstado As New DalEstado()
        Return dalEstado.BuscarPorSigla(pSiglaEstado)
    End Function

    Public Function ObterUFsOrdenadas() As List(Of Estado)
        Try
            ' Loads every state through the inherited ListarTodos and sorts by SiglaEstado; on any
            ' error the message is logged and an empty list, not Nothing, is returned.
            Return ListarTodos().OrderBy(Function(o) o.SiglaEstado).ToList()
        Catch ex As Exception
            objLog.Error("ObterUFsOrdenadas (BllEstado): " & ex.Message)
        End Try
        Return New List(Of Estado)
    End Function

End Class
