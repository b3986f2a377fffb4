' Lists a user's phone records by user code through a new DalTelefoneUsuario on each call.
Imports VOL.EvimailContext

Public Class BllTelefoneUsuario
	Inherits BllGenerics(Of TelefonesUsuario)

	Public Function ObterTelefonesPorUsuario(ByVal pCodUsuario As Integer) As List(Of TelefonesUsuario)
		Dim oDal As New DAL.DalTelefoneUsuario()
		Return oDal.ObterTelefonesPorUsuario(pCodUsuario)

	End Function

End Class
