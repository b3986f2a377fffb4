' Service types use only the generic operations inherited from BllGenerics.
Imports VOL.EvimailContext

Public Class BllTiposServico
	Inherits BllGenerics(Of TiposServico)

End Class
