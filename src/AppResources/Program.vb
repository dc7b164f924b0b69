' Runs one named export task from the command line and records the run in its task history. Main
' passes the licence and installation checks, sets the product version, builds the logger and
' parses the arguments into module fields, then hands over to ExecuteTask. ExecuteTask points the
' logger at a per-run folder, writes a running row to the history and settles both credential
' pairs: from the schedule settings, from the switches or from a dialog. It then starts the
' TaskRunner form. All run state lives in Friend fields of the module, so the order of calls in
' Main matters: TaskName and TaskId must be set before ExecuteTask builds folder names and history
' rows from them.
Imports Pelvera.Office.Application.Schedule

''' <summary>
''' Holds the runner's state as Friend fields that every method here reads and writes instead of
''' passing parameters.
''' </summary>
Module ExportRunner

#Region "Variables"
    ''' <summary>
    ''' Created by InitializeLogger and pointed first at the run log, then back at the error log;
    ''' ExecuteTask releases it in its Finally block.
    ''' </summary>
    Friend m_objLogger As Logging.LogWriter
    Friend TaskName As String
    Friend TaskId As String
    ''' <summary>
    ''' Set once at the start of Main and never changed, so every RecordTaskHistory call in a run
    ''' looks up the same history row by task name and this value.
    ''' </summary>
    Friend StartTime As Date
    Friend EndTime As Date
    Friend OutputFolder As String
    Friend ReportSummary As String
    Friend ResultMessage As String
    ''' <summary>
    ''' Overwritten by SetLoggerFilePath on failure and by every RecordTaskHistory call with the
    ''' status text being written.
    ''' </summary>
    Friend LastError As String
    Friend CredentialKey As String
    Friend UserAlias As String
    Friend AliasPassword As String
    Friend ServiceKey As String
    Friend UserIdentity As String
    Friend Password As String
    ''' <summary>
    ''' Filled by ExecuteTask from the schedule defaults, the switches or the dialog, and left
    ''' Nothing when none of these paths runs.
    ''' </summary>
    Friend Credentials As System.Net.ICredentials
    Friend ProxyKey As String
    Friend SecondaryIdentity As String
    Friend SecondaryPassword As String
    Friend SecondaryCredentials As System.Net.ICredentials
    ''' <summary>
    ''' Set only when a user value follows the primary mode switch; it then gives the command-line
    ''' identity priority over every other credential source.
    ''' </summary>
    Friend ExplicitUserMode As Boolean = False
    Friend ExplicitSecondaryMode As Boolean = False
    ''' <summary>
    ''' Starts True; cleared by the non-interactive switch, and again in ExecuteTask when the
    ''' process can show no UI.
    ''' </summary>
    Friend Interactive As Boolean = True
    Friend TaskRow As DataRow = Nothing
    ''' <summary>
    ''' Set only on the scheduled path in ExecuteTask.
    ''' </summary>
    Friend IsScheduled As Boolean = False

    ''' <summary>
    ''' A named system semaphore with one slot out of one, created when the module's fields are
    ''' first initialised; every process opening the same name shares the same count.
    ''' </summary>
    Friend InstanceLock As New System.Threading.Semaphore(1, 1, StringResources.InstanceLockName())

    ''' <summary>
    ''' Set only by GetCommandLineArguments, when the run id starts with StringAt468Len2.
    ''' </summary>
    Friend IsRelaunch As Boolean = False
    Friend DefaultText As String = ""

#End Region

    ''' <summary>
    ''' Single-threaded apartment is required by Windows Forms for the dialog and the TaskRunner
    ''' form.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        StartTime = DateTime.Now
        Environment.CurrentDirectory = Application.StartupPath() ' set the current directory to XPlicaTaskRunner's path
        ' Both handlers are attached before any other work, so failures in the checks below still
        ' reach the log, provided a logger exists by then.
        AddHandler Application.ThreadException, AddressOf XPlicaRunner_UIThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf XPlicaRunner_UnhandledException
        ' Turns off the Windows Forms check that raises an exception when a control is used from a
        ' thread other than the one that created it.
        Control.CheckForIllegalCrossThreadCalls = False
        Application.EnableVisualStyles()

        If Not Support.LicenseGate.CanStart() Then
            Return
        End If

        ' The licence file path is the data folder with the licence file name appended.
        Support.LicenseGate.Initialize(Support.AppSettings.DataFolder() & StringResources.LicenseFileName())
        Dim sKey As String = Support.AppSettings.ReadProductKey()
        ' Must run before InitializeLogger, which copies the product name, long name and version
        ' from ProductInfo into the logger.
        Call CheckAndSetAssemblyVersion()
        ' A non-empty result from ValidateInstallation ends the run with nothing logged, since the
        ' logger does not exist yet.
        If Not String.IsNullOrEmpty(Support.AppSettings.ValidateInstallation()) Then
            Return
        End If

        ' The logger is needed before argument parsing, which reports bad arguments through
        ' LoggerFactory.Current().
        If Not InitializeLogger() Then
            Return
        End If

        If Not GetCommandLineArguments() Then
            ' IIf evaluates both arms and returns Object; a task name or identity that is still
            ' Nothing is logged as NotSetText.
            m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.RunnerLogCategory(), _
                IIf(Not TaskName Is Nothing, TaskName, StringResources.NotSetText()), _
                IIf(Not UserIdentity Is Nothing, UserIdentity, StringResources.NotSetText()), _
                StringResources.InteractiveLabel() & CStr(Interactive), _
                StringResources.RunEndedText())
            Return
        Else
            ' The licence is checked only after the components are found, so a missing component
            ' is reported before an invalid licence.
            If Conditions.ConditionChecker.CheckComponents(False, False) Then
                If Support.LicenseGate.IsLicensed() = False Then
                    m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.RunnerLogCategory(), StringResources.LicenseInvalidText())
                    Return
                End If
            Else
                m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.RunnerLogCategory(), StringResources.ComponentMissingText())
                Return
            End If
        End If

        Call ExecuteTask()
    End Sub

    ''' <summary>
    ''' The run behind the command line and licence checks: the run folder and its log, the
    ''' history row, the credentials (scheduled, from the switches or by the prompt) and the export.
    ''' </summary>
    Friend Sub ExecuteTask()
        ' The run folder is built from the task log root, the task name and StartTime, so two runs
        ' of one task started at different times get different folders.
        OutputFolder = String.Format(StringResources.TaskRunFolderFormat(), Support.AppSettings.TaskLogRoot(), TaskName, StartTime)
        ReportSummary = String.Format(StringResources.TaskSummaryFormat(), TaskName, StartTime)

        Dim logHeaders As New ArrayList()
        logHeaders.Add(New Logging.LogHeader(StringResources.TaskNameHeader(), TaskName))
        logHeaders.Add(New Logging.LogHeader(StringResources.TaskRunIdHeader(), TaskId))
        ' The headers are attached before the log path changes, so that the per-run log receives
        ' them.
        m_objLogger.LogHeaders = logHeaders

        Try
            Dim bStartExecution As Boolean = False
            If SetLoggerFilePath(String.Concat(OutputFolder, StringResources.TaskLogFileName())) = True Then
                ' Task run log file name and path is successfully set.
                ' You can write the task run activity log now.
                logHeaders = Nothing ' Clear the task specific header collection
                ' Signalling stays off for the whole run and is turned back on in the Finally
                ' block, just before the closing entry in the error log.
                m_objLogger.EnableSignaling = False
                ' Writes the first history row with the identities as parsed; later calls find the
                ' same row by task name and StartTime and replace its values.
                RecordTaskHistory(StringResources.RunningStatusText(), False)

                ScheduleTaskSettings.Initialize(Support.AppSettings.DatabasePath(), Support.AppSettings.DatabaseOptions())
                ScheduleTaskSettings.LoadSettings(String.Concat(Application.StartupPath, StringResources.SchedulerSettingsFile()))
                ' Both the Windows-environment check and the user's access check must pass before
                ' the run counts as scheduled; otherwise the run falls back to the switches or the
                ' dialog.
                If ScheduleTaskSettings.CanTaskBeRuninWindowsEnvironment(TaskName, True) AndAlso ScheduleTaskSettings.CurrentUserHasAccessToRunTaskInXPlicaApplication(TaskName) Then
                    bStartExecution = True
                    IsScheduled = True
                    UserIdentity = String.Concat(System.Environment.UserDomainName, StringResources.StringAt186Len2(), System.Environment.UserName)
                    Credentials = System.Net.CredentialCache.DefaultCredentials
                    SecondaryIdentity = String.Concat(System.Environment.UserDomainName, StringResources.StringAt186Len2(), System.Environment.UserName)
                    SecondaryCredentials = System.Net.CredentialCache.DefaultCredentials
                    ' Written a second time so that the existing row is rewritten with the current
                    ' user's identity in both identity columns.
                    RecordTaskHistory(StringResources.RunningStatusText(), False)
                Else
                    ' The prompt is shown only when the non-interactive switch was absent and
                    ' the process can show UI, for example when it is not running as a
                    ' service. Mono's UserInteractive is always False; there an X display counts.
                    Interactive = Interactive And (Environment.UserInteractive OrElse Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
                    ' Primary credentials are chosen in this order: explicit user mode, alias,
                    ' service key, credential key, then the process's default credentials. A user
                    ' name that TrySplitUserName cannot split is logged and cancels the run, but
                    ' the secondary selection below still runs.
                    If Interactive = False Then
                        bStartExecution = True
                        Dim sUserName As String = Nothing
                        Dim sDomain As String = Nothing
                        If ExplicitUserMode Then
                            If Support.AppSettings.TrySplitUserName(UserIdentity, sUserName, sDomain) = True Then
                                Credentials = New System.Net.NetworkCredential(sUserName, Password, sDomain)
                            Else
                                Logging.LoggerFactory.Current().WriteToLog(StringResources.CredentialLogSource(), StringResources.RunnerLogCategory(), StringResources.UserNameInvalidText(), UserIdentity)
                                bStartExecution = False
                            End If
                        ElseIf UserAlias <> String.Empty Then
                            If Support.AppSettings.TrySplitUserName(UserAlias, sUserName, sDomain) = True Then
                                Credentials = New System.Net.NetworkCredential(sUserName, Password, sDomain)
                            Else
                                Logging.LoggerFactory.Current().WriteToLog(StringResources.CredentialLogSource(), StringResources.RunnerLogCategory(), StringResources.UserNameInvalidText(), UserAlias)
                                bStartExecution = False
                            End If
                        ElseIf ServiceKey <> String.Empty Then
                            Credentials = Support.CredentialFactory.FromKey(ServiceKey)
                        ElseIf CredentialKey <> String.Empty Then
                            Credentials = Support.CredentialFactory.FromKey(CredentialKey)
                        Else
                            Credentials = System.Net.CredentialCache.DefaultCredentials
                        End If

                        ' The same precedence applies to the secondary pair, except that the proxy
                        ' key takes the service key's place and SecondaryPassword is used.
                        If ExplicitSecondaryMode Then
                            If Support.AppSettings.TrySplitUserName(SecondaryIdentity, sUserName, sDomain) = True Then
                                SecondaryCredentials = New System.Net.NetworkCredential(sUserName, SecondaryPassword, sDomain)
                            Else
                                Logging.LoggerFactory.Current().WriteToLog(StringResources.CredentialLogSource(), StringResources.RunnerLogCategory(), StringResources.UserNameInvalidText(), SecondaryIdentity)
                                bStartExecution = False
                            End If
                        ElseIf UserAlias <> String.Empty Then
                            If Support.AppSettings.TrySplitUserName(UserAlias, sUserName, sDomain) = True Then
                                SecondaryCredentials = New System.Net.NetworkCredential(sUserName, SecondaryPassword, sDomain)
                            Else
                                Logging.LoggerFactory.Current().WriteToLog(StringResources.CredentialLogSource(), StringResources.RunnerLogCategory(), StringResources.UserNameInvalidText(), UserAlias)
                                bStartExecution = False
                            End If
                        ElseIf ProxyKey <> String.Empty Then
                            SecondaryCredentials = Support.CredentialFactory.FromKey(ProxyKey)
                        ElseIf CredentialKey <> String.Empty Then
                            SecondaryCredentials = Support.CredentialFactory.FromKey(CredentialKey)
                        Else
                            SecondaryCredentials = System.Net.CredentialCache.DefaultCredentials
                        End If
                    Else
                        ' In the interactive case the dialog is only pre-filled in the same order;
                        ' the credentials actually used are whatever it returns on OK.
                        Dim oGetLoginCredentials As New CredentialDialog
                        oGetLoginCredentials.Text = String.Concat(TaskName, StringResources.CredentialTitleSuffix())
                        If ExplicitUserMode Then
                            oGetLoginCredentials.SetUser(UserIdentity)
                        ElseIf UserAlias <> String.Empty Then
                            oGetLoginCredentials.SetUser(UserAlias)
                        ElseIf ServiceKey <> String.Empty Then
                            oGetLoginCredentials.SetUser(ServiceKey)
                        ElseIf CredentialKey <> String.Empty Then
                            ' A credential key goes to SetKey rather than SetUser, so the dialog
                            ' receives it through a separate entry point.
                            oGetLoginCredentials.SetKey(CredentialKey)
                        Else
                            ' Default : Current User
                            oGetLoginCredentials.SetUser(String.Concat(System.Environment.UserDomainName, StringResources.StringAt186Len2(), System.Environment.UserName))
                        End If

                        If ExplicitSecondaryMode Then
                            oGetLoginCredentials.SetSecondaryUser(SecondaryIdentity)
                        ElseIf UserAlias <> String.Empty Then
                            oGetLoginCredentials.SetSecondaryUser(UserAlias)
                        ElseIf ProxyKey <> String.Empty Then
                            oGetLoginCredentials.SetSecondaryUser(ProxyKey)
                        ElseIf CredentialKey <> String.Empty Then
                            oGetLoginCredentials.SetSecondaryKey(CredentialKey)
                        Else
                            ' Default : Current User
                            oGetLoginCredentials.SetSecondaryUser(String.Concat(System.Environment.UserDomainName, StringResources.StringAt186Len2(), System.Environment.UserName))
                        End If
                        If oGetLoginCredentials.ShowDialog() = DialogResult.OK Then
                            bStartExecution = True
                            Credentials = oGetLoginCredentials.PrimaryCredential()
                            SecondaryCredentials = oGetLoginCredentials.SecondaryCredential()
                            ' Rewrites the history row only after the user has confirmed the
                            ' dialog.
                            RecordTaskHistory(StringResources.RunningStatusText(), False)
                        Else
                            ' A cancelled dialog starts no run; SyncTaskData clears the run folder
                            ' and removes the history row written at the start.
                            SyncTaskData()
                        End If
                        If Not oGetLoginCredentials Is Nothing Then
                            oGetLoginCredentials.Close()
                            oGetLoginCredentials.Dispose()
                            oGetLoginCredentials = Nothing
                        End If
                    End If
                End If
                If bStartExecution = True Then
                    ' ServicePointManager applies to the whole process, so this callback governs
                    ' certificate checks for every connection the task run opens.
                    System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf Support.AppSettings.ValidateServerCertificate
                    ' Application.Run blocks until the TaskRunner form closes, so the Finally
                    ' block below runs only after the export has finished.
                    Application.Run(New TaskRunner)
                End If
            Else
                ' LastError still holds the exception message from SetLoggerFilePath here; it is
                ' concatenated before RecordTaskHistory replaces LastError with the combined text,
                ' and the row is marked failed.
                RecordTaskHistory(String.Concat(StringResources.LogFileFailedText(), LastError), True)
            End If
            logHeaders = Nothing
        Catch ex As Exception
            ' The logger may still point at the run log here, so the message lands in the run log
            ' rather than the error log.
            m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.RunnerLogCategory(), ex.Message)
        Finally
            ' Errors while switching back to the error log are swallowed so that ReleaseLogger is
            ' always reached.
            Try
                m_objLogger.LogHeaders = Nothing
                If SetLoggerFilePath(Support.AppSettings.ErrorLogPath()) = True Then
                    m_objLogger.EnableSignaling = True
                    m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.RunnerLogCategory(), TaskName, TaskId, StringResources.RunEndedText())
                End If
            Catch ex As Exception
            End Try
            Logging.LoggerFactory.ReleaseLogger(m_objLogger)
        End Try
    End Sub

    Private Sub CheckAndSetAssemblyVersion()
        Dim assemblyInformation As FileVersionInfo = Nothing
        Try
            ' A failure to read the executable's version info is absorbed and handled by the
            ' parameterless SetVersion below.
            assemblyInformation = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        Catch ex As Exception
            assemblyInformation = Nothing
        End Try
        If assemblyInformation IsNot Nothing Then
            Support.ProductInfo.SetVersion(assemblyInformation)
        Else
            Support.ProductInfo.SetVersion()
        End If
    End Sub

    ''' <summary>
    ''' Returns False on any exception; Main then exits with nothing logged.
    ''' </summary>
    Private Function InitializeLogger() As Boolean
        Dim bLoggerInitialized As Boolean = False
        Try
            m_objLogger = Logging.LoggerFactory.CreateLogger(Pelvera.Office.Application.Logging.LogFileType.Application)
            m_objLogger.ProductName = Support.ProductInfo.ProductName
            m_objLogger.ProductLongName = Support.ProductInfo.ProductLongName
            m_objLogger.ProductVersion = Support.ProductInfo.ProductVersion
            ' The gateway signal name comes from StringAt2152Len52, and signalling is turned on
            ' for the error log that Main writes to.
            m_objLogger.GatewaySignalName = StringResources.StringAt2152Len52()
            m_objLogger.EnableSignaling = True
            m_objLogger.ErrorLogPath = Support.AppSettings.ErrorLogPath()
            bLoggerInitialized = True
        Catch ex As Exception
            bLoggerInitialized = False
        End Try
        Return bLoggerInitialized
    End Function

    ''' <summary>
    ''' Any exception from setting the path is kept in LastError, which ExecuteTask puts into the
    ''' failed history row.
    ''' </summary>
    Private Function SetLoggerFilePath(ByVal sPath As String) As Boolean
        Dim bLogFilePathSet As Boolean = False
        Try
            m_objLogger.ErrorLogPath = sPath
            bLogFilePathSet = True
        Catch ex As Exception
            bLogFilePathSet = False
            LastError = ex.Message
        End Try
        Return bLogFilePathSet
    End Function

    Private Function GetTaskStartTime(ByVal dTimeOfDay As Date) As String
        ' Creates a time stamp constructed from the month, day-of-month, year and time of day that 
        ' we pass in.
        Dim sTimeStamp As String
        ' Every part is written with CStr and no padding, so hour 9, minute 5 and second 7 produce
        ' 9, 5 and 7 rather than 09, 05 and 07.
        sTimeStamp = CStr(DateAndTime.Month(dTimeOfDay)) & StringResources.StringAt224Len2() & CStr(DateAndTime.Day(dTimeOfDay)) & StringResources.StringAt224Len2() & CStr(DateAndTime.Year(dTimeOfDay))
        sTimeStamp = sTimeStamp & StringResources.StringAt20Len2() & CStr(DateAndTime.Hour(dTimeOfDay)) & StringResources.StringAt40Len2() & CStr(DateAndTime.Minute(dTimeOfDay)) & StringResources.StringAt40Len2() & CStr(DateAndTime.Second(dTimeOfDay))
        Return sTimeStamp
    End Function

    Private Function GetCommandLineArguments() As Boolean
        ' Resets the credential fields on every call; both identities default to the current
        ' domain and user joined by StringAt186Len2.
        UserAlias = String.Empty
        UserIdentity = String.Concat(Environment.UserDomainName, StringResources.StringAt186Len2(), Environment.UserName)
        SecondaryIdentity = String.Concat(Environment.UserDomainName, StringResources.StringAt186Len2(), Environment.UserName)
        AliasPassword = String.Empty
        Password = String.Empty
        SecondaryPassword = String.Empty
        ServiceKey = String.Empty
        ProxyKey = String.Empty

        Dim bGotTaskName As Boolean = False
        Dim bIsFirstArgument As Boolean

        ' The count includes the executable's own name, so 1 to 8 real arguments are accepted; any
        ' other count shows an error box and returns False.
        If Environment.GetCommandLineArgs.Length >= 2 AndAlso Environment.GetCommandLineArgs.Length <= 9 Then
            ' bIsFirstArgument only marks the first argument for skipping here: it starts True, the
            ' first pass through the loop clears it, and it is not read after the loop.
            bIsFirstArgument = True
            ' Holds the mode set by the two mode switches. Until either is seen, value
            ' switches fill the shared fields (alias, alias password, credential key). After
            ' that they fill the primary or the secondary fields. A mode switch therefore has
            ' to come before the values it applies to, and it stays in force until the other
            ' one appears.
            Dim enumArgType As TriState = TriState.UseDefault
            Dim sArg As String
            For Each sArg In Environment.GetCommandLineArgs
                ' Each argument is trimmed and then compared without regard to case, using the
                ' invariant culture.
                sArg = sArg.Trim
                If bIsFirstArgument Then
                    ' Skip the first argument, which is always the name of the application.
                    bIsFirstArgument = False
                ElseIf String.Compare(sArg, StringResources.StringAt964Len18(), True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    Interactive = False
                ElseIf String.Compare(sArg, StringResources.StringAt1032Len14(), True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    enumArgType = TriState.True
                ElseIf String.Compare(sArg, StringResources.StringAt744Len24(), True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    enumArgType = TriState.False
                ElseIf sArg.StartsWith(StringResources.StringAt348Len6(), True, Globalization.CultureInfo.InvariantCulture) = True Then
                    ' The value is the text after the first three characters; an argument of three
                    ' characters or fewer yields an empty value.
                    Dim sValue As String = CStr(IIf(sArg.Length > 3, sArg.Substring(3), ""))
                    Select Case enumArgType
                        Case TriState.UseDefault
                            UserAlias = sValue
                        Case TriState.True
                            ' Given the task name, this switch, the primary mode switch and this
                            ' switch again, the first value lands in UserAlias and the second in
                            ' UserIdentity with ExplicitUserMode set.
                            UserIdentity = sValue
                            ExplicitUserMode = True
                        Case TriState.False
                            SecondaryIdentity = sValue
                            ExplicitSecondaryMode = True
                    End Select
                ElseIf sArg.StartsWith(StringResources.StringAt272Len6(), True, Globalization.CultureInfo.InvariantCulture) = True Then
                    Dim sValue As String = CStr(IIf(sArg.Length > 3, sArg.Substring(3), ""))
                    Select Case enumArgType
                        Case TriState.UseDefault
                            AliasPassword = sValue
                        Case TriState.True
                            Password = sValue
                        Case TriState.False
                            SecondaryPassword = sValue
                    End Select
                ElseIf sArg.StartsWith(StringResources.StringAt224Len18(), True, Globalization.CultureInfo.InvariantCulture) = True Then
                    ' For this switch the value starts after nine characters rather than three.
                    Dim sValue As String = CStr(IIf(sArg.Length > 9, sArg.Substring(9), ""))
                    Select Case enumArgType
                        Case TriState.UseDefault
                            CredentialKey = sValue
                        Case TriState.True
                            ServiceKey = sValue
                        Case TriState.False
                            ProxyKey = sValue
                    End Select
                Else
                    ' Only the first argument that matches no switch and does not start with
                    ' StringAt224Len2 becomes the task name; every later one is logged and
                    ' ignored. An empty argument still becomes the task name, and the check below
                    ' then rejects it.
                    If bGotTaskName = False AndAlso sArg.StartsWith(StringResources.StringAt224Len2(), True, Globalization.CultureInfo.InvariantCulture) = False Then
                        TaskName = sArg
                        bGotTaskName = True
                    Else
                        Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), StringResources.StringAt2572Len58(), sArg)
                    End If
                End If
            Next
            ' TaskId stays empty when the task name is empty or the task does not exist. This
            ' function returns True only when TaskId is non-empty, which ExecuteTask relies on
            ' for the run id header.
            If bGotTaskName = True AndAlso TaskName <> String.Empty Then
                ' Cleared before LoadTaskSettings, which sets it only when the task exists.
                TaskId = String.Empty
                Call LoadTaskSettings()
                If TaskId <> String.Empty Then
                    If TaskId.StartsWith(StringResources.StringAt468Len2()) Then
                        IsRelaunch = True
                        ' Substring(1) removes exactly one leading character, so the relaunch
                        ' marker is expected to be a single character.
                        TaskId = TaskId.Substring(1)
                    End If
                    If IsRelaunch = True Then
                        Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), TaskName, TaskId, StringResources.StringAt196Len28())
                    Else
                        Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), TaskName, TaskId, StringResources.StringAt196Len10())
                    End If
                    Return True
                Else
                    Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), StringResources.StringAt1058Len122())
                    Return False
                End If
            Else
                Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), StringResources.StringAt2702Len76())
                Return False
            End If
        Else
            MessageBox.Show(String.Concat(StringResources.StringAt1766Len44(), Support.ProductInfo.ProductName, StringResources.StringAt1002Len30()), Support.ProductInfo.ErrorCaption(), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt3118Len46(), StringResources.StringAt398Len30())
            Return False
        End If
    End Function

#Region "Task History related methods "
    ''' <summary>
    ''' Can be called several times in a run; each call updates EndTime and LastError, then adds or
    ''' replaces the row keyed by task name and StartTime.
    ''' </summary>
    Public Sub RecordTaskHistory(ByVal statusText As String, Optional ByVal failed As Boolean = False)
        Dim oHistoryTable As DataTable
        Try
            EndTime = DateTime.Now()
            LastError = statusText
            ' The history file sits inside the run folder, so OutputFolder must already be set by
            ' ExecuteTask.
            Using taskHistory As New Pelvera.XPlica.TaskHistoryBase(TaskName, TaskId, System.IO.Path.Combine(OutputFolder, StringResources.StringAt2800Len30()))
                oHistoryTable = taskHistory.GetHistory()
                If Not oHistoryTable Is Nothing Then
                    ' Find matches the two values against the table's primary-key columns in
                    ' order; a lookup failure is caught below and logged.
                    TaskRow = oHistoryTable.Rows.Find(New Object() {TaskName, StartTime})
                    If TaskRow Is Nothing Then
                        ' The ten values are assigned by column position, so the array order must
                        ' follow the table's column order.
                        TaskRow = oHistoryTable.Rows.Add(New Object() {TaskName, TaskId, StartTime, EndTime, LastError, UserIdentity, SecondaryIdentity, failed, True, ReportSummary})
                    Else
                        TaskRow.ItemArray = New Object() {TaskName, TaskId, StartTime, EndTime, LastError, UserIdentity, SecondaryIdentity, failed, True, ReportSummary}
                    End If
                    ' Save is called only when GetHistory returned a table; with Nothing, no row
                    ' is written and no error is logged.
                    taskHistory.Save()
                End If
                oHistoryTable = Nothing
            End Using
        Catch ex As Exception
            m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt2984Len34(), ex.Message)
        End Try
    End Sub

    Public Sub SyncTaskData()
        Dim objTaskHx As Support.AppSettings = Nothing
        Dim oHistoryTable As DataTable = Nothing
        Try
            objTaskHx = New Support.AppSettings
            oHistoryTable = objTaskHx.GetHistory()
            ' The history row is removed only when ClearFolder reports that the run folder was
            ' cleared; a failed clear leaves both the folder's contents and the row in place.
            If Not oHistoryTable Is Nothing AndAlso Support.AppSettings.ClearFolder(OutputFolder, True) = True Then
                ' The start time is passed as text produced by CStr, which formats the date
                ' according to the current culture.
                Support.AppSettings.RemoveTaskRun(TaskName, CStr(StartTime), oHistoryTable)
            End If
        Catch ex As Exception
            m_objLogger.WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt2488Len38(), ex.Message)
        Finally
            If Not oHistoryTable Is Nothing Then
                oHistoryTable.Dispose()
                oHistoryTable = Nothing
            End If
            If Not objTaskHx Is Nothing Then
                objTaskHx.Connection().Dispose()
                objTaskHx = Nothing
            End If
        End Try
    End Sub

    Public Sub LoadTaskSettings()
        ' For a missing or unknown task nothing is assigned, so TaskId keeps the empty value set
        ' by the caller.
        If TaskName IsNot Nothing AndAlso Not String.IsNullOrEmpty(TaskName) AndAlso Support.AppSettings.TaskExists(TaskName) = True Then
            Dim oTask As Pelvera.XPlica.Exporting.Model.TaskSettings = Pelvera.XPlica.Exporting.Model.TaskSettings.CreateInstance(TaskName, StringResources.StringAt1948Len14())
            TaskId = oTask.CreateRunId()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A handler on Application.ThreadException stops Windows Forms from showing its default error
    ''' dialog; errors raised while logging are swallowed here as well.
    ''' </summary>
    Private Sub XPlicaRunner_UIThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Try
            If (Logging.LoggerFactory.Current() IsNot Nothing) Then
                Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt1822Len34(), e.Exception)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub XPlicaRunner_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            ' If ExceptionObject is not an Exception, the cast throws and the empty Catch absorbs
            ' it; this handler cannot keep the process from ending.
            Dim exc As Exception = CType(e.ExceptionObject, Exception)
            If (Logging.LoggerFactory.Current() IsNot Nothing) Then
                Logging.LoggerFactory.Current().WriteToLog(StringResources.StringAt1856Len14(), StringResources.StringAt1206Len40(), exc)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Module
