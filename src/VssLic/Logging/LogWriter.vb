Imports System.Text

Namespace Logging

    ''' <summary>
    ''' The file logger that every part writes through: each WriteToLog call appends one line
    ''' to ErrorLogPath, after the header block of LogHeaders when the file is started.
    ''' </summary>
    Public Class LogWriter

#Region "Fields"
        Private ReadOnly _sync As New Object()
        Private _errorLogPath As String
        Private _headersWritten As Boolean
#End Region

#Region "Properties"
        Public Property ProductName As String
        Public Property ProductLongName As String
        Public Property ProductVersion As String
        Public Property GatewaySignalName As String
        Public Property EnableSignaling As Boolean
        Public Property LogHeaders As ArrayList

        ''' <summary>
        ''' The log file. Setting it creates the missing folder and throws on a path that cannot be used.
        ''' Until it is set, lines go to a file named after the program in the temporary folder.
        ''' </summary>
        Public Property ErrorLogPath As String
            Get
                If String.IsNullOrEmpty(_errorLogPath) Then
                    Return Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName) & ".log")
                End If
                Return _errorLogPath
            End Get
            Set(value As String)
                Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(value))
                Directory.CreateDirectory(folder)
                SyncLock _sync
                    _errorLogPath = value
                    _headersWritten = False
                End SyncLock
            End Set
        End Property
#End Region

#Region "Writing"
        ''' <summary>
        ''' Appends one tab-separated line: time, source, category and each value (an exception by its text).
        ''' </summary>
        Public Sub WriteToLog(source As String, category As String, ParamArray args() As Object)
            Dim line As New StringBuilder()
            line.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")).Append(vbTab).Append(source).Append(vbTab).Append(category)
            If args IsNot Nothing Then
                For Each value As Object In args
                    line.Append(vbTab).Append(If(TypeOf value Is Exception, DirectCast(value, Exception).ToString(), Convert.ToString(value)))
                Next
            End If
            Try
                SyncLock _sync
                    Dim target As String = ErrorLogPath
                    If Not _headersWritten AndAlso LogHeaders IsNot Nothing Then
                        For Each header As LogHeader In LogHeaders
                            File.AppendAllText(target, header.Name & ": " & header.Value & Environment.NewLine)
                        Next
                    End If
                    _headersWritten = True
                    File.AppendAllText(target, line.ToString() & Environment.NewLine)
                End SyncLock
            Catch ex As IOException
                Trace.WriteLine(line.ToString())
            Catch ex As UnauthorizedAccessException
                Trace.WriteLine(line.ToString())
            End Try
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' One name and value of the header block written at the top of a log file.
    ''' </summary>
    Public Class LogHeader
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As String

        Public Sub New(name As String, value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Creates the program's logger and holds it while it is in use.
    ''' </summary>
    Public Class LoggerFactory
        Private Shared _current As LogWriter

        Public Shared Function CreateLogger(fileType As Pelvera.Office.Application.Logging.LogFileType) As LogWriter
            _current = New LogWriter()
            Return _current
        End Function

        ''' <summary>The logger made by CreateLogger, or Nothing before that and after ReleaseLogger.</summary>
        Public Shared Function Current() As LogWriter
            Return _current
        End Function

        Public Shared Sub ReleaseLogger(logger As LogWriter)
            If _current Is logger Then _current = Nothing
        End Sub
    End Class

End Namespace

Namespace Pelvera.Office.Application.Logging
    Public Enum LogFileType
        Application
    End Enum
End Namespace
