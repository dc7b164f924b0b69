Namespace Global.AppLogHost

    ''' <summary>
    ''' The search dialogs' logger: the shared file logger of the support library under the name the
    ''' dialogs call.
    ''' </summary>
    Public Class AppLogger
        Inherits Logging.LogWriter

        Private Shared ReadOnly _instance As New AppLogger()

        Public Shared Function GetInstance() As AppLogger
            Return _instance
        End Function
    End Class

End Namespace
