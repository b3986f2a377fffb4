''' <summary>
''' Parses the text into a Guid, so Guid.Parse throws on bad input, then returns the matching
''' request or Nothing.
''' </summary>
Public Class DalEnvioSolicitacao
    Inherits DalGenerics(Of EnvioSolicitacao)

    Public Function ObterEnvioSolicitacaoPorGuid(pStrGuid As String) As EnvioSolicitacao
        Dim guidSolicitacao As Guid = Guid.Parse(pStrGuid)
        Return Tabela.FirstOrDefault(Function(o) o.Identificador = guidSolicitacao)
    End Function

End Class
