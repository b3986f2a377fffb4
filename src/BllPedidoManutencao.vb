' Business-layer wrapper over DalPedidoManutencao that looks up an order by code and saves
' updates, stamping the modification time before saving.
Imports VOL.EvimailContext

Public Class BllPedidoManutencao

	Public Function BuscarPorIdentificador(ByVal pCodPedido As Integer) As Pedido
		Dim oDal As New DAL.DalPedidoManutencao()

		Return oDal.BuscarPorIdentificador(pCodPedido)

	End Function

	Public Function AtualizarPedido(ByVal oPedido As Pedido) As Boolean

		Dim oDal As New DAL.DalPedidoManutencao()

		Try
			' The timestamp is set before saving, so the object keeps it even when Atualizar
			' throws and False is returned without logging.
			oPedido.DataAlteracao = DateTime.Now
			oDal.Atualizar(oPedido)

			Return True
		Catch ex As Exception
			Return False
		End Try

	End Function

End Class
