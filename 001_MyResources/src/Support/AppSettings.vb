Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Namespace Support

    ''' <summary>
    ''' The runner's view of the application settings: the data folders and the run-history store
    ''' it shares with the main window, user-name parsing and the certificate policy.
    ''' </summary>
    Public Class AppSettings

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
