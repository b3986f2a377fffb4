''' <summary>
''' Lists services of one type, either unordered or sorted by ascending Preco so the cheapest comes
''' first. BuscarPorCodServico only delegates to the inherited key lookup, which returns Nothing
''' when nothing matches.
''' </summary>
Public Class DalServico
    Inherits DalGenerics(Of Servico)

    Public Function BuscarPorTipo(pCodTipoServico As Integer) As List(Of Servico)
        Return Tabela.Where(Function(o) o.CodTipoServico = pCodTipoServico).ToList()
    End Function

    Public Function BuscarPorCodServico(pCodServico As Integer) As Servico
        Return BuscarPorIdentificador(pCodServico)
    End Function

    Public Function RetornaPrecosPorTipoServico(pCodTipoServico As Integer) As List(Of Servico)
        Return Tabela.Where(Function(o) o.CodTipoServico = pCodTipoServico).OrderBy(Function(o) o.Preco).ToList()
    End Function

End Class
