' User types use only the generic operations inherited from BllGenerics.
Imports VOL.EvimailContext

Public Class BllTiposUsuario
	Inherits BllGenerics(Of TiposUsuario)

End Class
