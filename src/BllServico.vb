' Service lookups by type code or by service code, each passed to a fresh DalServico instance with
' no extra logic in this layer.
Imports VOL.EvimailContext

Public Class BllServico
	Inherits BllGenerics(Of Servico)

	Public Function BuscarPorTipo(ByVal pCodTipoServico As Integer) As List(Of Servico)
		Dim oDal As New DAL.DalServico()
		Return oDal.BuscarPorTipo(pCodTipoServico)

	End Function

	Public Function BuscarPorCodServico(ByVal pCodServico As Integer) As Servico
		Dim oDal As New DAL.DalServico()
		Return oDal.BuscarPorCodServico(pCodServico)

	End Function

	''' <summary>
	''' This is a separate DAL call from BuscarPorTipo, although both take a service type code and
	''' return Servico lists.
	''' </summary>
	Public Function RetornaPrecosPorTipoServico(ByVal pCodTipoServico As Integer) As List(Of Servico)
		Dim oDal As New DAL.DalServico()
		Return oDal.RetornaPrecosPorTipoServico(pCodTipoServico)

	End Function

End Class
