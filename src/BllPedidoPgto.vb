' Inserts a payment record with the inherited Incluir and SubmitChanges, and returns True only
' when both report success.
Imports VOL.EvimailContext

Partial Public Class BllPedidoPgto
	Inherits BllGenerics(Of PedidoPagamento)

	Public Function InserirPedidoPgto(ByVal pPedidoPgto As PedidoPagamento) As Boolean
		Try
			If Incluir(pPedidoPgto) Then
				If SubmitChanges() Then
					Return True
				End If
			End If
		Catch ex As Exception
			' Exceptions are logged with the method name and end in False, the same result as a
			' failed step.
			objLog.Error("InserirPedidoPgto(BllPedidoPgto): " & ex.Message())

		End Try
		Return False

	End Function

End Class
