' Country business class relying only on the inherited generic operations.
Imports VOL
Public Class BllPais : Inherits BllGenerics(Of EvimailContext.Pai)

End Class
