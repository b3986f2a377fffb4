''' <summary>
''' Configurações lidas do appSettings do arquivo de configuração da aplicação.
''' </summary>
Public Class Config
    Public Shared ReadOnly Property SMTPServer As String = ConfigurationManager.AppSettings("SMTPServer")
    Public Shared ReadOnly Property EmailFrom As String = ConfigurationManager.AppSettings("EmailFrom")
    Public Shared ReadOnly Property NomeFrom As String = ConfigurationManager.AppSettings("NomeFrom")
    Public Shared ReadOnly Property EnderecoSite As String = ConfigurationManager.AppSettings("EnderecoSite")
End Class
