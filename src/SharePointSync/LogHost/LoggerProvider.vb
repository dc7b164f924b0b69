Namespace LogHost

    ''' <summary>
    ''' The library's logger: one shared Logging.LogWriter, reached under the accessor names its
    ''' callers use.
    ''' </summary>
    Public Class LoggerProvider
        Inherits Logging.LogWriter

        Private Shared ReadOnly _instance As New LoggerProvider()

        Public Shared ReadOnly Property Instance() As LoggerProvider
            Get
                Return _instance
            End Get
        End Property

        Public Shared Function GetLogger() As LoggerProvider
            Return _instance
        End Function

        Public Shared Function GetInstance() As LoggerProvider
            Return _instance
        End Function

    End Class

End Namespace
