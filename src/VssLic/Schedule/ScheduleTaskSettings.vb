Imports System.Xml

Namespace Pelvera.Office.Application.Schedule

    ''' <summary>
    ''' The scheduled tasks of the product. They are kept in the XML settings file that ServerName
    ''' (or LoadSettings) points at, one element per task:
    ''' &lt;ScheduledTasks&gt;&lt;Task Name="" Schedule="Daily|Weekly|..." Status="Ready|Queued|Running|Disabled" User="DOMAIN\user" /&gt;&lt;/ScheduledTasks&gt;
    ''' A missing file holds no task. The file is read on every call, so changes made by another program are seen.
    ''' </summary>
    Public Class ScheduleTaskSettings

#Region "Fields"
        Private Const TaskElement As String = "Task"
        Private Shared ReadOnly _sync As New Object()
        Private Shared _serverName As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XPlicaCleaner.xml")
#End Region

        Protected Sub New()
        End Sub

#Region "Settings"
        ''' <summary>
        ''' The XML settings file that holds the scheduled tasks (by default XPlicaCleaner.xml beside the program).
        ''' </summary>
        Public Shared Property ServerName As String
            Get
                Return _serverName
            End Get
            Set(value As String)
                _serverName = value
            End Set
        End Property

        ''' <summary>
        ''' The identity the scheduler is reached with; the settings file needs no sign-in, so it is not kept.
        ''' </summary>
        Public Shared Sub SetTaskIdentity(userName As String, password As String)
        End Sub

        ''' <summary>
        ''' The application database the runner works with; the tasks stay in the settings file, so it is not kept.
        ''' </summary>
        Public Shared Sub Initialize(databasePath As String, options As Object)
        End Sub

        ''' <summary>
        ''' Points the scheduler at the settings file that holds the tasks.
        ''' </summary>
        Public Shared Sub LoadSettings(settingsFile As String)
            ServerName = settingsFile
        End Sub
#End Region

#Region "Queries"
        Public Shared Function CheckIfTaskExists(taskName As String, ignoreCase As Boolean) As Boolean
            Return FindTask(LoadDocument(), taskName, ignoreCase) IsNot Nothing
        End Function

        Public Shared Function IsWeeklySchedule(taskName As String) As Boolean
            Return HasValue(FindTask(LoadDocument(), taskName, True), "Schedule", "Weekly")
        End Function

        ''' <summary>
        ''' True when the task is known to the scheduler and not disabled.
        ''' </summary>
        Public Shared Function CanTaskBeRuninWindowsEnvironment(taskName As String, ignoreCase As Boolean) As Boolean
            Dim task As XmlElement = FindTask(LoadDocument(), taskName, ignoreCase)
            Return task IsNot Nothing AndAlso Not HasValue(task, "Status", "Disabled")
        End Function

        ''' <summary>
        ''' True when the task runs under the account of the current user (DOMAIN\user).
        ''' </summary>
        Public Shared Function CurrentUserHasAccessToRunTaskInXPlicaApplication(taskName As String) As Boolean
            Return HasValue(FindTask(LoadDocument(), taskName, True), "User", Environment.UserDomainName & "\" & Environment.UserName)
        End Function

        ''' <summary>
        ''' True when the scheduler has started the task or queued it to start.
        ''' </summary>
        Public Shared Function IsTaskInProgress(taskName As String, ignoreCase As Boolean) As Boolean
            Dim task As XmlElement = FindTask(LoadDocument(), taskName, ignoreCase)
            Return HasValue(task, "Status", "Running") OrElse HasValue(task, "Status", "Queued")
        End Function

        Public Shared Function IsTaskRunning(taskName As String) As Boolean
            Return HasValue(FindTask(LoadDocument(), taskName, True), "Status", "Running")
        End Function
#End Region

#Region "Changes"
        ''' <summary>
        ''' Removes the task from the settings file.
        ''' </summary>
        Public Shared Sub DeleteScheduleTask(taskName As String)
            SyncLock _sync
                Dim document As XmlDocument = LoadDocument()
                Dim task As XmlElement = FindTask(document, taskName, True)
                If task IsNot Nothing Then
                    task.ParentNode.RemoveChild(task)
                    document.Save(ServerName)
                End If
            End SyncLock
        End Sub
#End Region

#Region "Helpers"
        Private Shared Function LoadDocument() As XmlDocument
            Dim document As New XmlDocument()
            If File.Exists(ServerName) Then
                document.Load(ServerName)
            End If
            Return document
        End Function

        Private Shared Function FindTask(document As XmlDocument, taskName As String, ignoreCase As Boolean) As XmlElement
            If document.DocumentElement Is Nothing Then Return Nothing
            For Each task As XmlElement In document.DocumentElement.GetElementsByTagName(TaskElement)
                If String.Compare(task.GetAttribute("Name"), taskName, ignoreCase, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    Return task
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function HasValue(task As XmlElement, attribute As String, value As String) As Boolean
            Return task IsNot Nothing AndAlso String.Equals(task.GetAttribute(attribute), value, StringComparison.OrdinalIgnoreCase)
        End Function
#End Region

    End Class

End Namespace

Namespace Pelvera.Windows.Application.Schedule

    ''' <summary>
    ''' The name the main window imports; the one class above serves it.
    ''' </summary>
    Public Class ScheduleTaskSettings
        Inherits Global.Pelvera.Office.Application.Schedule.ScheduleTaskSettings

        Private Sub New()
        End Sub
    End Class

End Namespace
