''' <summary>
''' The runner's hidden strings, one member each. Switches, separators, file names and formats
''' carry the value the command line, the paths and the history need; every other member
''' returns its own name.
''' </summary>
Friend NotInheritable Class StringResources

#Region "Command line"
    ''' <summary>
    ''' Unlike most members below, these hold literal text, so editing one changes the exact
    ''' characters the command line must carry, including the leading slash.
    ''' </summary>
    Friend Shared ReadOnly Property StringAt224Len2 As String = "/"
    Friend Shared ReadOnly Property StringAt964Len18 As String = "/noprompt"
    Friend Shared ReadOnly Property StringAt1032Len14 As String = "/server"
    Friend Shared ReadOnly Property StringAt744Len24 As String = "/proxyserver"
    ''' <summary>
    ''' The trailing colon is part of each value and sits between the switch and whatever follows it
    ''' in the same argument.
    ''' </summary>
    Friend Shared ReadOnly Property StringAt348Len6 As String = "/u:"
    Friend Shared ReadOnly Property StringAt272Len6 As String = "/p:"
    Friend Shared ReadOnly Property StringAt224Len18 As String = "/credkey:"
    Friend Shared ReadOnly Property StringAt186Len2 As String = "\"
    Friend Shared ReadOnly Property StringAt468Len2 As String = "*"
    Friend Shared ReadOnly Property StringAt20Len2 As String = " "
    Friend Shared ReadOnly Property StringAt40Len2 As String = ":"
#End Region

#Region "Files, folders and formats"
    Friend Shared ReadOnly Property StringAt2800Len30 As String = "TaskHistory.xml"
    ''' <summary>
    ''' TaskRunner.ExportTask passes this name, together with the task name, to
    ''' TaskSettings.CreateInstance, which yields the task's settings.
    ''' </summary>
    Friend Shared ReadOnly Property StringAt1948Len14 As String = "Job.xml"
    Friend Shared ReadOnly Property StringAt2152Len52 As String = "StringAt2152Len52"
    Friend Shared ReadOnly Property InstanceLockName As String = "InstanceLockName"
    ''' <summary>
    ''' The leading backslash means this is joined to a folder by plain concatenation; Path.Combine
    ''' would treat it as rooted and drop the folder part.
    ''' </summary>
    Friend Shared ReadOnly Property LicenseFileName As String = "\License.lic"
    ''' <summary>
    ''' {0} and {1} are joined with no separator, so {0} must end in one. The date formats as eight
    ''' date digits, a hyphen and six 24-hour time digits, so a run at 14:05:09 ends in -140509. The
    ''' trailing backslash lets a file name be appended directly.
    ''' </summary>
    Friend Shared ReadOnly Property TaskRunFolderFormat As String = "{0}{1}\{2:yyyyMMdd-HHmmss}\"
    ''' <summary>
    ''' The log file name is typed out here, not taken from TaskLogFileName, so changing that
    ''' member's value leaves this path unchanged. Unlike the run-folder format, this one puts the
    ''' backslash between {0} and the timestamp itself.
    ''' </summary>
    Friend Shared ReadOnly Property TaskSummaryFormat As String = "{0}\{1:yyyyMMdd-HHmmss}\TaskLogFileName.log"
    Friend Shared ReadOnly Property TaskLogFileName As String = "TaskLogFileName.log"
    ''' <summary>
    ''' As with the licence file name, the leading backslash expects concatenation onto a folder
    ''' path without a trailing separator.
    ''' </summary>
    Friend Shared ReadOnly Property SchedulerSettingsFile As String = "\XPlicaCleaner.xml"
#End Region

#Region "Log sources and categories"
    ''' <summary>
    ''' TaskRunner writes its log entries under its own LogSource constant, not under any member of
    ''' this region.
    ''' </summary>
    Friend Shared ReadOnly Property StringAt1856Len14 As String = "StringAt1856Len14"
    Friend Shared ReadOnly Property RunnerLogCategory As String = "RunnerLogCategory"
    Friend Shared ReadOnly Property StringAt3118Len46 As String = "StringAt3118Len46"
    Friend Shared ReadOnly Property StringAt2984Len34 As String = "StringAt2984Len34"
    Friend Shared ReadOnly Property StringAt2488Len38 As String = "StringAt2488Len38"
    Friend Shared ReadOnly Property StringAt1822Len34 As String = "StringAt1822Len34"
    Friend Shared ReadOnly Property StringAt1206Len40 As String = "StringAt1206Len40"
    Friend Shared ReadOnly Property CredentialLogSource As String = "CredentialLogSource"
#End Region

#Region "Messages and captions"
    ''' <summary>
    ''' TaskRunner builds its export status text inline rather than from these members.
    ''' </summary>
    Friend Shared ReadOnly Property NotSetText As String = "NotSetText"
    Friend Shared ReadOnly Property InteractiveLabel As String = "InteractiveLabel"
    Friend Shared ReadOnly Property RunEndedText As String = "RunEndedText"
    Friend Shared ReadOnly Property LicenseInvalidText As String = "LicenseInvalidText"
    Friend Shared ReadOnly Property ComponentMissingText As String = "ComponentMissingText"
    Friend Shared ReadOnly Property UserNameInvalidText As String = "UserNameInvalidText"
    Friend Shared ReadOnly Property StringAt2572Len58 As String = "StringAt2572Len58"
    Friend Shared ReadOnly Property StringAt1058Len122 As String = "StringAt1058Len122"
    Friend Shared ReadOnly Property StringAt2702Len76 As String = "StringAt2702Len76"
    Friend Shared ReadOnly Property StringAt398Len30 As String = "StringAt398Len30"
    Friend Shared ReadOnly Property StringAt196Len28 As String = "StringAt196Len28"
    Friend Shared ReadOnly Property StringAt196Len10 As String = "StringAt196Len10"
    Friend Shared ReadOnly Property StringAt1766Len44 As String = "StringAt1766Len44"
    Friend Shared ReadOnly Property StringAt1002Len30 As String = "StringAt1002Len30"
    Friend Shared ReadOnly Property CredentialTitleSuffix As String = "CredentialTitleSuffix"
    Friend Shared ReadOnly Property TaskNameHeader As String = "TaskNameHeader"
    Friend Shared ReadOnly Property TaskRunIdHeader As String = "TaskRunIdHeader"
    Friend Shared ReadOnly Property RunningStatusText As String = "RunningStatusText"
    Friend Shared ReadOnly Property LogFileFailedText As String = "LogFileFailedText"
#End Region

End Class
