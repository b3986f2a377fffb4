' Forwards resource listing requests to a new dalRecurso on each call, either by identification
' string or by user code.
Imports VOL.EvimailContext

Public Class BllRecurso

	Public Function ListarRecursos(ByVal Identificacao As String) As List(Of Manutencao)
		Dim oDal As New DAL.dalRecurso()
		Return oDal.ListarRecursos(Identificacao)
	End Function

	Public Function ListarRecursosDisponiveis(ByVal CodUsuario As Integer) As List(Of Manutencao)
		Dim oDal As New DAL.dalRecurso()
		Return oDal.ListarRecursosDisponiveis(CodUsuario)
	End Function

End Class
