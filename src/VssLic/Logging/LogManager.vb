Namespace Logging

    ''' <summary>The main window's logger: the shared file logger under its own name.</summary>
    Public Class LogManager
        Inherits LogWriter

        Private Shared ReadOnly _instance As New LogManager()

        Public Shared Function GetInstance() As LogManager
            Return _instance
        End Function
    End Class

    ''' <summary>The licence dialog's logger name; GetInstance gives the same shared logger.</summary>
    Public Class EventLogger
        Inherits LogManager
    End Class

End Namespace
