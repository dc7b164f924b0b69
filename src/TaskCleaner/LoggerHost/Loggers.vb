Imports System.IO

Namespace LoggerHost

''' <summary>
''' The cleaner's application log (the shared file logger of the support library).
''' </summary>
Public Class Logging
    Inherits Global.Logging.LogWriter

    Private Shared ReadOnly m_instance As New Logging()

    Public Shared Function Instance() As Logging
        Return m_instance
    End Function
End Class

''' <summary>
''' The cleanup's diagnostics log, in the log folder of the data folder. Each line is appended and
''' the file closed again, so the cleanup can delete it.
''' </summary>
Public Class XPlicaCleanerDiagnostics
    Inherits Global.Logging.LogWriter

    Private Shared ReadOnly m_instance As New XPlicaCleanerDiagnostics()

    Public Shared Function Instance() As XPlicaCleanerDiagnostics
        Dim logFile As String = Path.Combine(XPlicaTaskCleaner.LogFilePath, XPlicaTaskCleaner.DIAGNOSTIC_LOG_FILENAME)
        If m_instance.ErrorLogPath <> logFile Then m_instance.ErrorLogPath = logFile
        Return m_instance
    End Function

    ''' <summary>
    ''' Writes one line under the names of the step and its detail.
    ''' </summary>
    Public Overloads Sub WriteToLog(ByVal source As MBCleanerTaskLogDetails, ByVal category As MBCleanerTaskLogDetails, ByVal ParamArray args() As Object)
        MyBase.WriteToLog(source.ToString(), category.ToString(), args)
    End Sub
End Class

End Namespace
