Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Namespace Support

    ''' <summary>
    ''' The runner's view of the application settings: the data folders and the run-history store
    ''' it shares with the main window, user-name parsing and the certificate policy.
    ''' </summary>
    Public Class AppSettings
        Inherits TaskDatabase

#Region "Store and folders"
        ''' <summary>The history store this instance reads; disposing it releases the history table.</summary>
        Public Function Connection() As IDisposable
            Return GetConnection()
        End Function

        ''' <summary>The root of the run folders: the records folder the main window opens a run's File from.</summary>
        Public Shared Function TaskLogRoot() As String
            Return GetRecordsDirectory() & Path.DirectorySeparatorChar
        End Function

        ''' <summary>The program's own log while no task log is in use.</summary>
        Public Shared Function ErrorLogPath() As String
            Return Path.Combine(DataFolder, Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".log")
        End Function

        Public Shared Function DatabasePath() As String
            Return GetHistoryPath()
        End Function

        ''' <summary>The history store is read and written whole, so it takes no options.</summary>
        Public Shared Function DatabaseOptions() As Object
            Return Nothing
        End Function

        ''' <summary>"" when the data folder is there or can be made; else why not.</summary>
        Public Shared Function ValidateInstallation() As String
            Try
                Directory.CreateDirectory(DataFolder)
                Return String.Empty
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Public Shared Function ReadProductKey() As String
            Return ProductInfo.LicenseKey
        End Function

        Public Shared Function TaskExists(ByVal taskName As String) As Boolean
            Return File.Exists(Pelvera.XPlica.TaskBase.GetTaskFilePath(taskName))
        End Function

        ''' <summary>
        ''' Removes the rows of the task run started at startTimeText (the start time as CStr gives
        ''' it) from the history table and writes the table back to the store it was read from.
        ''' </summary>
        Public Shared Sub RemoveTaskRun(ByVal taskName As String, ByVal startTimeText As String, ByVal history As DataTable)
            For Each row As DataRow In history.Select()
                If CStr(row("TaskName")) = taskName AndAlso CStr(row("StartTime")) = startTimeText Then row.Delete()
            Next
            history.AcceptChanges()
            history.DataSet.WriteXml(GetHistoryPath())
        End Sub
#End Region


#Region "Users and certificates"
        ''' <summary>
        ''' Splits "DOMAIN\user" at its last separator. A name without a separator, or with an empty
        ''' user part, cannot be split.
        ''' </summary>
        Public Shared Function TrySplitUserName(ByVal fullName As String, ByRef userName As String, ByRef domain As String) As Boolean
            If String.IsNullOrEmpty(fullName) Then Return False
            Dim position As Integer = fullName.LastIndexOf("\"c)
            If position < 0 OrElse position = fullName.Length - 1 Then Return False
            domain = fullName.Substring(0, position)
            userName = fullName.Substring(position + 1)
            Return True
        End Function

        ''' <summary>
        ''' The certificate policy of every HTTPS connection of a run: a certificate is accepted
        ''' when it has no policy errors.
        ''' </summary>
        Public Shared Function ValidateServerCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
            Return sslPolicyErrors = SslPolicyErrors.None
        End Function
#End Region

#Region "Run folders"
        ''' <summary>
        ''' Deletes the folder (with its content when recursive is set). A folder that is not
        ''' there counts as cleared; a failure is logged and gives False.
        ''' </summary>
        Public Shared Function ClearFolder(ByVal folderPath As String, ByVal recursive As Boolean) As Boolean
            Try
                If Directory.Exists(folderPath) Then Directory.Delete(folderPath, recursive)
                Return True
            Catch ex As Exception
                If Logging.LoggerFactory.Current() IsNot Nothing Then
                    Logging.LoggerFactory.Current().WriteToLog("AppSettings", "ClearFolder", folderPath, ex.Message)
                End If
                Return False
            End Try
        End Function
#End Region

    End Class

End Namespace
