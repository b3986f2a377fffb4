''' <summary>
''' Enums used across the program. EnumStatusEmail and EnumTipoServico values are compared with
''' integer columns and seeded, so their numbers must stay as stored in the database.
''' </summary>
Public Class Enumeracao

    Public Enum EnumRetornoRecuperarSenha
        Ok
        UsuarioNaoExistente
        ErroEmail
    End Enum

    Public Enum EnumDirecaoEmail
        EnviadoEEncaminhado = 1
        Encaminhado = 2
    End Enum

    Public Enum EnumStatusAnexoEmail
        ComAnexo = 1
        SemAnexo = 2
    End Enum

    Public Enum EnumStatusEmail
        Enviando = 1
        Enviado = 2
        Erro = 3
        Recebendo = 4
        ErroEnderecamento = 5
    End Enum

    Public Enum EnumTipoServico
        Periodo = 1
        CreditoEmail = 2
    End Enum

End Class
