' Handles order items: looking one up by code, cancelling renewal by reloading the item and
' clearing RenovarServico before the inherited SubmitChanges, and switching the active flag
' through the DAL.
Imports VOL.EvimailContext

Partial Public Class bllPedidoItem
	Inherits BllGenerics(Of PedidoIten)

	Public Function BuscarPorIdentificador(ByVal pCodPedidoItem As Integer) As PedidoIten
		Dim oDal As New DAL.dalPedidoItem()
		Return oDal.BuscarPorIdentificador(pCodPedidoItem)
	End Function

	Public Function CancelarRenovacao(ByVal oPedidoItem As PedidoIten) As Boolean
		Try
			' Works on a freshly loaded copy, so only CodPedidoItem is read from the argument and
			' the passed item is left unchanged.
			Dim oPedItem As PedidoIten = BuscarPorIdentificador(oPedidoItem.CodPedidoItem)
			If oPedItem IsNot Nothing Then
				oPedItem.DataAlteracao = Date.Now
				oPedItem.RenovarServico = False
				Return SubmitChanges()
			End If
		Catch ex As Exception
			objLog.Error("CancelarRenovacao (bllPedidoItem): " & ex.Message())
		End Try
		' Reached when the item is not found or an exception has been logged.
		Return False

    End Function

    ''' <summary>
    ''' If ativo is omitted, the flag is set to True.
    ''' </summary>
    Public Sub AlterarIndAtivo(ByVal pCodPedido As String, Optional ByVal ativo As Boolean = True)
        Dim oDal As New DAL.dalPedidoItem()
        oDal.AlterarIndAtivo(pCodPedido, ativo)
    End Sub

End Class
