Imports System.Configuration

''' <summary>
''' The application's folders and its run-history store. Everything lives under one data folder:
''' the task folders (Tasks), the record files (Records), the work folder (Work) and the history
''' table (History.xml, a DataSet XML file). The data folder comes from the app setting
''' <c>DataFolder</c>, or a folder under the local application data when the setting is absent.
''' </summary>
Public Class TaskDatabase

#Region "Fields"
    Private Shared _dataFolder As String
    Private ReadOnly _store As New DataSet(HistoryDataSetName)
#End Region

#Region "Names"
    Public Const DataFolderSetting As String = "DataFolder"
    Public Const MachineAddressSetting As String = "MachineAddress"
    Public Const RunnerPathSetting As String = "RunnerPath"
    Public Const HistoryDataSetName As String = "History"
    Public Const HistoryTableName As String = "TaskHistory"
    Public Const HistoryFileName As String = "History.xml"
    ''' <summary>The columns in the order the runner writes a row; ParentStart and Succeeded follow them.</summary>
    Public Shared ReadOnly HistoryColumns As String() = {"TaskName", "TaskId", "StartTime", "EndTime", "Result", "Details", "Comments", "Failed", "Recorded", "File"}
#End Region

#Region "Folders"
    ''' <summary>
    ''' The data folder: set here (tests), else the app setting, else the default under local application data.
    ''' </summary>
    Public Shared Property DataFolder As String
        Get
            If Not String.IsNullOrEmpty(_dataFolder) Then Return _dataFolder
            Dim setting As String = ConfigurationManager.AppSettings(DataFolderSetting)
            If Not String.IsNullOrEmpty(setting) Then Return setting
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Backend")
        End Get
        Set(value As String)
            _dataFolder = value
        End Set
    End Property

    ''' <summary>The data folder with a closing separator, so a file name can be appended.</summary>
    Public Shared Function GetSettingsFolder() As String
        Return DataFolder.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
    End Function

    Public Shared Function GetTasksDirectory() As String
        Return Path.Combine(DataFolder, "Tasks")
    End Function

    Public Shared Function GetRecordsDirectory() As String
        Return Path.Combine(DataFolder, "Records")
    End Function

    Public Shared Function GetDeploymentPath() As String
        Return Path.Combine(DataFolder, "Work")
    End Function

    Public Shared Function GetProgramFilesPath() As String
        Return Application.StartupPath
    End Function

    Public Shared Function GetProgramDataPath() As String
        Return DataFolder
    End Function

    ''' <summary>The machine of the service pipe: the app setting <c>MachineAddress</c>, else this machine.</summary>
    Public Shared Function GetMachineAddress() As String
        Dim setting As String = ConfigurationManager.AppSettings(MachineAddressSetting)
        Return If(String.IsNullOrEmpty(setting), "localhost", setting)
    End Function
    ''' <summary>The task runner program: the app setting <c>RunnerPath</c>, else AppResources.exe beside this program.</summary>
    Public Shared Function GetRunnerPath() As String
        Dim setting As String = ConfigurationManager.AppSettings(RunnerPathSetting)
        Return If(String.IsNullOrEmpty(setting), Path.Combine(Application.StartupPath, "AppResources.exe"), setting)
    End Function
#End Region

#Region "Files"
    ''' <summary>Deletes a record file; force clears its attributes first. False when the file is not there.</summary>
    Public Shared Function DeleteRecordFile(ByVal filePath As String, ByVal force As Boolean) As Boolean
        If Not File.Exists(filePath) Then Return False
        If force Then File.SetAttributes(filePath, FileAttributes.Normal)
        File.Delete(filePath)
        Return True
    End Function

    ''' <summary>A span as hours:minutes:seconds, e.g. 00:02:30.</summary>
    Public Shared Function FormatDuration(ByVal duration As TimeSpan) As String
        Return String.Format("{0:00}:{1:00}:{2:00}", Math.Truncate(duration.TotalHours), Math.Abs(duration.Minutes), Math.Abs(duration.Seconds))
    End Function
#End Region

#Region "History"
    Public Shared Function GetHistoryPath() As String
        Return Path.Combine(DataFolder, HistoryFileName)
    End Function

    ''' <summary>
    ''' The history table, read from the store. Primary key TaskName + StartTime. ParentStart holds the
    ''' parent run's start time as text ("" for a top-level run); Succeeded is computed from Failed.
    ''' </summary>
    Public Function GetHistory() As DataTable
        Dim table As DataTable = _store.Tables(HistoryTableName)
        If table Is Nothing Then
            table = _store.Tables.Add(HistoryTableName)
            For Each name As String In HistoryColumns
                Select Case name
                    Case "StartTime", "EndTime" : table.Columns.Add(name, GetType(DateTime))
                    Case "Failed", "Recorded" : table.Columns.Add(name, GetType(Boolean))
                    Case Else : table.Columns.Add(name, GetType(String))
                End Select
            Next
            table.Columns.Add("ParentStart", GetType(String)).DefaultValue = String.Empty
            table.Columns.Add("Succeeded", GetType(Boolean), "Failed = False")
            table.PrimaryKey = New DataColumn() {table.Columns("TaskName"), table.Columns("StartTime")}
            If File.Exists(GetHistoryPath()) Then _store.ReadXml(GetHistoryPath(), XmlReadMode.IgnoreSchema)
        End If
        Return table
    End Function

    ''' <summary>The store that holds the history table; disposing it releases the table.</summary>
    Public Function GetConnection() As IDisposable
        Return _store
    End Function

    ''' <summary>Writes the history table back to the store.</summary>
    Public Sub Save()
        Directory.CreateDirectory(DataFolder)
        GetHistory().AcceptChanges()
        _store.WriteXml(GetHistoryPath())
    End Sub
#End Region

End Class
