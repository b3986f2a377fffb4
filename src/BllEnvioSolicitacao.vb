' Business wrapper for send requests: each lookup, by numeric code or by GUID string, creates a
' new DalEnvioSolicitacao and returns whatever it finds.
Imports DAL
Imports VOL
Public Class BllEnvioSolicitacao : Inherits BllGenerics(Of EvimailContext.EnvioSolicitacao)

    Public Function BuscarPorIdentificador(pCodEnvioSolicitacao As Integer) As EvimailContext.EnvioSolicitacao
        Dim dalEnvioSolicitacao As New DalEnvioSolicitacao()
        Return dalEnvioSolicitacao.BuscarPorIdentificador(pCodEnvioSolicitacao)
    End Function

    Public Function ObterEnvioSolicitacaoPorGuid(pStrGuid As String) As EvimailContext.EnvioSolicitacao
        Dim dalEnvioSolicitacao As New DalEnvioSolicitacao()
        Return dalEnvioSolicitacao.ObterEnvioSolicitacaoPorGuid(pStrGuid)
    End Function

End Class
