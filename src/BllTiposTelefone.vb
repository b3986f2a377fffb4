' Fetches the mobile, home and business phone types, each through its own DalTiposTelefone
' instance. None of these calls takes a parameter, so the DAL decides which record is returned.
Imports VOL.EvimailContext

Public Class BllTiposTelefone
	Inherits BllGenerics(Of TiposTelefone)

	Public Function BuscarTipoTelefoneCelular() As TiposTelefone
		Dim oDal As New DAL.DalTiposTelefone()
		Return oDal.BuscarTipoTelefoneCelular()
	End Function

	Public Function BuscarTipoTelefoneResidencial() As TiposTelefone
		Dim oDal As New DAL.DalTiposTelefone()
		Return oDal.BuscarTipoTelefoneResidencial()
	End Function

	Public Function BuscarTipoTelefoneComercial() As TiposTelefone
		Dim oDal As New DAL.DalTiposTelefone()
		Return oDal.BuscarTipoTelefoneComercial()
	End Function

End Class
