Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>Keeps a serialisable settings object in a binary file.</summary>
Public NotInheritable Class SettingsSerializer(Of T As Class)

    ''' <summary>The settings in the file, or Nothing when it is missing or cannot be read.</summary>
    Public Shared Function ReadFromBinary(ByVal filePath As String) As T
        Try
            Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                Return TryCast(New BinaryFormatter().Deserialize(stream), T)
            End Using
        Catch ex As Exception
            WriteError("ReadFromBinary", filePath, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>Writes the settings to the file, creating its folder; False when that fails.</summary>
    Public Shared Function WriteToBinary(ByVal filePath As String, ByVal settings As T) As Boolean
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(filePath)))
            Using stream As New FileStream(filePath, FileMode.Create, FileAccess.Write)
                Call New BinaryFormatter().Serialize(stream, settings)
            End Using
            Return True
        Catch ex As Exception
            WriteError("WriteToBinary", filePath, ex)
            Return False
        End Try
    End Function

    Private Shared Sub WriteError(ByVal method As String, ByVal filePath As String, ByVal ex As Exception)
        Logging.LogManager.GetInstance().WriteToLog("SettingsSerializer", method, filePath, ex.Message)
    End Sub

End Class
