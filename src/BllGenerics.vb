' Generic base for the business classes, giving list, insert, delete and save operations over
' DalGenerics(Of T), plus a shared logger and two return-value properties. Each operation builds a
' new DalGenerics instance per call.
Imports DAL
Public Class BllGenerics(Of T As Class)

    ''' <summary>
    ''' Every derived class logs through this same named log4net logger.
    ''' </summary>
    Protected objLog As log4net.ILog = log4net.LogManager.GetLogger("LogInFile")

    Private _EnumRetorno As [Enum]
    Property EnumRetorno() As [Enum]
        Get
            Return _EnumRetorno
        End Get
        Set(ByVal value As [Enum])
            _EnumRetorno = value
        End Set
    End Property

    Private _MensagemRetorno As String
    Property MensagemRetorno() As String
        Get
            Return _MensagemRetorno
        End Get
        Set(ByVal value As String)
            _MensagemRetorno = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever DalGenerics.BuscarTodos yields; exceptions are not caught here.
    ''' </summary>
    Public Function ListarTodos() As List(Of T)

        Dim dal As New DalGenerics(Of T)

        Return dal.BuscarTodos()

    End Function

    Public Overridable Overloads Function Incluir(entity As T) As Boolean

        Dim dal As New DalGenerics(Of T)

        Try
            dal.Incluir(entity)
            ' A failed insert never returns False: the error message is logged and a different
            ' exception is thrown, so callers must catch it rather than test the result.
            Return True 'ok
        Catch ex As Exception
            objLog.Error("BllGenerics (Incluir): " & ex.Message)
            Throw New System.NotImplementedException
        End Try

    End Function

    Public Overridable Overloads Function Excluir(entity As T) As Boolean

        Dim dal As New DalGenerics(Of T)
        Try
            dal.Excluir(entity)
            Return True
        Catch ex As Exception
            objLog.Error("BllGenerics (Excluir): " & ex.Message)
            Throw New System.NotImplementedException
        End Try

    End Function

    Public Overridable Overloads Function SubmitChanges() As Boolean
        Try
            Dim dal As New DalGenerics(Of T)
            Return dal.SubmitChanges()
        Catch ex As Exception
            objLog.Error("BllGenerics (SubmitChanges): " & ex.Message)
            Throw New System.NotImplementedException
        End Try
    End Function

End Class
