Imports System.Xml.Serialization

Namespace Pelvera.XPlica

    ''' <summary>
    ''' A task lives in its own folder under the tasks directory; the folder holds the task file.
    ''' </summary>
    Public Class TaskBase
        ''' <summary>The task file in each task folder: the XML of <see cref="Exporting.Model.TaskSettings"/>.</summary>
        Public Const TaskFileName As String = "Job.xml"

        Public Shared Function GetTaskDirectory(ByVal taskName As String) As String
            Return Path.Combine(TaskDatabase.GetTasksDirectory(), taskName)
        End Function

        Public Shared Function GetTaskFilePath(ByVal taskName As String) As String
            Return Path.Combine(GetTaskDirectory(taskName), TaskFileName)
        End Function
    End Class

End Namespace

Namespace Pelvera.XPlica.Exporting.Model

    ''' <summary>
    ''' The task file: the task's name and type, kept as XML in the task folder.
    ''' </summary>
    <XmlRoot("Task")>
    Public Class TaskSettings
        Public Property Name As String
        ''' <summary>The type picked in the task-type chooser.</summary>
        Public Property TaskType As String
        ''' <summary>
        ''' What the runner exports: the site of the task, and for a list or folder task the list (its
        ''' title) and the folder within it (its server-relative URL).
        ''' </summary>
        Public Property SiteUrl As String
        Public Property ListName As String
        Public Property FolderUrl As String

        ''' <summary>Reads the task file <paramref name="fileName"/> of the task folder <paramref name="taskName"/>.</summary>
        Public Shared Function CreateInstance(ByVal taskName As String, ByVal fileName As String) As TaskSettings
            Using reader As New StreamReader(Path.Combine(TaskBase.GetTaskDirectory(taskName), fileName))
                Return CType(New XmlSerializer(GetType(TaskSettings)).Deserialize(reader), TaskSettings)
            End Using
        End Function

        ''' <summary>Writes the task file into the task folder of <see cref="Name"/>, creating the folder.</summary>
        Public Sub Save()
            Directory.CreateDirectory(TaskBase.GetTaskDirectory(Name))
            Using writer As New StreamWriter(TaskBase.GetTaskFilePath(Name))
                Call New XmlSerializer(GetType(TaskSettings)).Serialize(writer, Me)
            End Using
        End Sub

        ''' <summary>A new id for one run of the task.</summary>
        Public Function CreateRunId() As String
            Return Guid.NewGuid().ToString()
        End Function
    End Class

End Namespace
