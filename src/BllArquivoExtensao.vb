''' <summary>
''' Business wrapper for file extension records; RetornaExtensao hands the code to the data layer
''' and returns its result.
''' </summary>
Public Class BllArquivoExtensao
    Inherits BllGenerics(Of VOL.EvimailContext.ArquivoExtensao)

    Public Function RetornaExtensao(ByVal codExtensao As Integer) As String
        'cria o objeto
        Dim dalArquivoExtensao As New DAL.DalArquivoExtensao
        'retorna a extensao
        Return dalArquivoExtensao.RetornaExtensao(codExtensao)
    End Function


End Class
