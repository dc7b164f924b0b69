' Stand-in for the Windows credential store (Credential Manager): a plain text file, one credential a line,
' "Type<TAB>Target<TAB>UserName<TAB>Password". The file is named by the appSettings key
' "CredentialStoreFile" of the program's .config, by default Credentials.txt in the XPlica folder of the
' local application data. Compiled into the support library VssLic.
Imports System.Configuration
Imports System.Net

Namespace Pelvera.Office.Application.WindowsManagement

    ''' <summary>The kinds of stored credential.</summary>
    Public Enum StoredCredentialType
        Generic = 1
    End Enum

    ''' <summary>
    ''' Reads, lists and deletes the credentials kept in the store file.
    ''' </summary>
    Public NotInheritable Class StoredCredential

        ''' <summary>Targets of the credentials stored for scheduled tasks start with this text.</summary>
        Public Const ScheduleTaskTargetPrefix As String = "XPlica.ScheduleTask."

        Private Shared ReadOnly _sync As New Object()
        Private Shared _storeFile As String = ConfigurationManager.AppSettings("CredentialStoreFile")

        Private Sub New()
        End Sub

        ''' <summary>The store file (from the setting, or its default).</summary>
        Public Shared Property StoreFile As String
            Get
                If String.IsNullOrEmpty(_storeFile) Then
                    Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "XPlica"), "Credentials.txt")
                End If
                Return _storeFile
            End Get
            Set(value As String)
                _storeFile = value
            End Set
        End Property

        ''' <summary>
        ''' The targets of the generic credentials stored for scheduled tasks; an empty array when there is none.
        ''' </summary>
        Public Shared Function EnumScheduleTasksCredential() As String()
            Dim targets As New List(Of String)
            For Each fields As String() In ReadEntries()
                If fields(0) = StoredCredentialType.Generic.ToString() AndAlso fields(1).StartsWith(ScheduleTaskTargetPrefix, StringComparison.OrdinalIgnoreCase) Then
                    targets.Add(fields(1))
                End If
            Next
            Return targets.ToArray()
        End Function

        ''' <summary>
        ''' The user name and password stored under the target as a generic credential, or Nothing.
        ''' </summary>
        Public Shared Function Load(target As String) As NetworkCredential
            For Each fields As String() In ReadEntries()
                If fields(0) = StoredCredentialType.Generic.ToString() AndAlso String.Equals(fields(1), target, StringComparison.OrdinalIgnoreCase) Then
                    Return New NetworkCredential(fields(2), fields(3))
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Removes the credential of the given target and type from the store.
        ''' </summary>
        Public Shared Sub Delete(target As String, type As StoredCredentialType)
            SyncLock _sync
                If Not File.Exists(StoreFile) Then Return
                Dim kept As New List(Of String)
                For Each line As String In File.ReadAllLines(StoreFile)
                    Dim fields As String() = line.Split(ControlChars.Tab)
                    If fields.Length < 4 OrElse fields(0) <> type.ToString() OrElse Not String.Equals(fields(1), target, StringComparison.OrdinalIgnoreCase) Then
                        kept.Add(line)
                    End If
                Next
                File.WriteAllLines(StoreFile, kept.ToArray())
            End SyncLock
        End Sub

        Private Shared Function ReadEntries() As List(Of String())
            Dim entries As New List(Of String())
            SyncLock _sync
                If File.Exists(StoreFile) Then
                    For Each line As String In File.ReadAllLines(StoreFile)
                        Dim fields As String() = line.Split(ControlChars.Tab)
                        If fields.Length >= 4 Then entries.Add(fields)
                    Next
                End If
            End SyncLock
            Return entries
        End Function

    End Class

End Namespace
