Namespace Logging

    ''' <summary>The main window's logger: the shared file logger under its own name.</summary>
    Public Class LogManager
        Inherits LogWriter

        Private Shared ReadOnly _instance As New LogManager()

        Public Shared Function GetInstance() As LogManager
            Return _instance
        End Function
    End Class

    ''' <summary>The licence dialog's logger: the shared file logger under its own name.</summary>
    Public Class EventLogger
        Inherits LogWriter

        Private Shared ReadOnly _instance As New EventLogger()

        Public Shared Function GetInstance() As EventLogger
            Return _instance
        End Function
    End Class

End Namespace
